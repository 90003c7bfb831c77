namespace Magellan.MagellanSession
{
    /// <summary>
    /// The data subscriptions a session can hold.
    /// </summary>
    public enum SubscriptionType
    {
        Both,
        Galtavex,
        Belrobex,
        // No subscription restricts the choice, as with both.
        NotDefined = Both
    }
}
