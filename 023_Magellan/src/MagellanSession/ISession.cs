/*
 * Exposes the session's subscription type as a read-only value.
 */
namespace Magellan.MagellanSession
{
    public interface ISession
    {
        SubscriptionType SubscriptionType { get; }
    }
}
