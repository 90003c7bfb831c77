/*
 * Contract for the search screen's view model. It holds the current search model and updates
 * classification visibility, with a blocking variant. It has hooks for the user entering and
 * leaving the keyword, refreshes each kind of selection and restores default values.
 */
using Browser.Infrastructure;
using Models;
using Models.Classification;

namespace keyword_search_new.ViewModels
{
    public interface ISearchViewModel : IViewModel
    {
        ISearchModel Search { get; set; }

        void UpdateVisibility(UpdateClassificationVisibilityRequest request);
        void UpdateVisibilityBlocking(ClassificationName classificationName);
        void UserEnteredKeyword();
        void UserLeftKeyword();
        void UpdateGeoSelections();
        void UpdateSourceSelections();
        void UpdateConceptSelections();
        void UpdateFrequencySelections();
        void UpdateSeriesTypeSelections();
        void SetDefaultValues();
    }
}
