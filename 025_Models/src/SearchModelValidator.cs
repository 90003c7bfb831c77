/*
 * Stateless rules for a search: bounds on the result count, acceptance of the keyword, and the
 * required mix of geography and source selections.
 */
using System;

namespace Models
{
    public class SearchModelValidator : ISearchModelValidator
    {

        public const int MaxSeriesInSearchResults = 3000;

        /// <summary>
        /// Accepts 1 to MaxSeriesInSearchResults inclusive, so 0 and 3001 fail while 3000 passes.
        /// </summary>
        public bool IsValid(ulong count)
        {
            return CountIsValid(count);
        }

        /// <summary>
        /// Returns null when the selection is valid. The checks run in order: both counts zero
        /// gives the default instruction, no geography gives the geography message, and several
        /// geographies with no source give the source message. Example: geography 1 and source 0
        /// returns null.
        /// </summary>
        public string FiltersSelectionIsValidMessage(int geographySelectionCount, int sourceSelectionCount, string defFiltersInstruction)
        {
            const string geoNodeErrorMessage = "Select at least one Geography node";
            const string sourceNodeErrorMessage = "Select at least one Source node";

            if (geographySelectionCount == 0 && sourceSelectionCount == 0)
            {
                return defFiltersInstruction;
            }

            if (geographySelectionCount < 1)
            {
                return geoNodeErrorMessage;
            }

            if (geographySelectionCount > 1 && sourceSelectionCount < 1)
            {
                return sourceNodeErrorMessage;
            }

            return null;
        }

        /// <summary>
        /// Equals is ordinal and case-sensitive, so only the exact placeholder text is rejected.
        /// </summary>
        public bool KeywordIsValid(string keyword, string defKeyword)
        {
            return !string.IsNullOrWhiteSpace(keyword) && !keyword.Equals(defKeyword);
        }

        public bool FiltersSelectionIsValid(int geographySelectionCount, int sourceSelectionCount)
        {
            return geographySelectionCount == 1 || (geographySelectionCount > 1 && sourceSelectionCount > 0);
        }

        private static bool CountIsValid(ulong count)
        {
            return count > 0 && count <= MaxSeriesInSearchResults;
        }
    }
}
