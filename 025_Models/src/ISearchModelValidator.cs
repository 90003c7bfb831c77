/*
 * Declares the search checks: the keyword against a default keyword, the geography and source
 * selection counts, and a result count.
 */
namespace Models
{
    public interface ISearchModelValidator
    {
        bool KeywordIsValid(string keyword, string defKeyword);
        bool FiltersSelectionIsValid(int geographySelectionCount, int sourceSelectionCount);
        bool IsValid(ulong count);
        string FiltersSelectionIsValidMessage(int geographySelectionCount, int sourceSelectionCount, string defFilterInstruction);
    }
}
