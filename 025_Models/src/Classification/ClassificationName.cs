namespace Models.Classification
{
    /// <summary>
    /// Explicit values start at 1, so default(ClassificationName) is not a member.
    /// </summary>
    public enum ClassificationName
    {
        Geography = 1,
        Source = 2,
        Concept = 3,
        Industry = 4,
        Frequency = 5,
        Bank = 6,
        SeriesType = 7,
        // Other names the callers use, with the server's classification ids.
        Category = Concept,
        SourceDatabank = Source,
        MagellanChangesByDate = 11,
        SeriesCurrency = 12,
        // Names the search screen's filter events may carry; no classification tree of their own.
        Sort = 13,
        SeriesGenre = 14
    }
}
