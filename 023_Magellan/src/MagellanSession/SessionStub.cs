/*
 * Session with no state that always reports the Both subscription type.
 */
namespace Magellan.MagellanSession
{
    public class SessionStub : ISession
    {
        public SubscriptionType SubscriptionType
        {
            get { return SubscriptionType.Both; }
        }

    }
}
