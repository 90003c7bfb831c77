namespace Models.Classification
{
    /// <summary>
    /// Whether a classification node is shown. The models' own type, so that the trees are built
    /// without WPF (they run under Mono too); it has the members of the WPF enum of the same
    /// name, which a view converts it to.
    /// </summary>
    public enum Visibility
    {
        Visible,
        Hidden,
        Collapsed
    }
}
