namespace Magellan.MagellanSession
{
    /// <summary>
    /// The data subscriptions a session can hold.
    /// </summary>
    public enum SubscriptionType
    {
        Both,
        Galtavex,
        Belrobex
    }
}
