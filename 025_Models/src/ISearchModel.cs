/*
 * Defines the search screen's model, which raises PropertyChanged. It holds one classification
 * tree per filter dimension, the historical and forecast flags, the keyword, instruction and count
 * texts, and Inline lists for showing selections. It also declares ways to collect selections into
 * a SelectionsModel, apply visible nodes and clear each dimension.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Documents;
using Models.Classification;


namespace Models
{
    public interface ISearchModel
    {
        event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// There is one tree per classification, and they match the Geography, Source, Concept,
        /// Frequency and SeriesType names of ClassificationName.
        /// </summary>
        ObservableCollection<ClassificationItemModel> Geography { get; set; }
        ObservableCollection<ClassificationItemModel> Source { get; set; }
        ObservableCollection<ClassificationItemModel> Concept { get; set; }
        ObservableCollection<ClassificationItemModel> Frequency { get; set; }
        ObservableCollection<ClassificationItemModel> SeriesType { get; set; }
        /// <summary>
        /// It is get-only, unlike SeriesType above.
        /// </summary>
        ObservableCollection<ClassificationItemModel> SeriesTypeFilter { get; }

        bool Historical { get; set; }
        bool Forecast { get; set; }

        SelectionsModel CollectSelections();
        /// <summary>
        /// The parameter is nullable, so a caller can pass no classification name.
        /// </summary>
        SelectionsModel CollectSelectionsExcept(ClassificationName? classificationName);
        void ApplyVisibleNodes(SelectionModel visibleNodes);

        string KeywordInstruction { get; set; }
        string FiltersInstruction { get; set; }
        string ResultsCountDescription { get; set; }

        /// <summary>
        /// These two int counts match the parameters of
        /// ISearchModelValidator.FiltersSelectionIsValid, and the ulong Count matches
        /// ISearchModelValidator.IsValid.
        /// </summary>
        int SourceSelectionCount { get; set; }
        int GeographySelectionCount { get; set; }
        ulong Count { get; set; }

        /// <summary>
        /// Selections is read-only while the per-classification lists below are write-only, so
        /// Selections is the only Inline list callers can read.
        /// </summary>
        List<Inline> Selections { get; }
        List<Inline> GeographySelections { set; }
        List<Inline> SourceSelections { set; }
        List<Inline> ConceptSelections { set; }
        List<Inline> FrequencySelections { set; }
        List<Inline> SeriestypeSelections { set; }
        void ClearSourceSelection();
        void ClearGeoSelection();
        void ClearFrequencySelection();
        void ClearConceptSelection();
        void ClearSeriesTypeSelection();
        string Keyword { get; set; }
        bool GeoHasSelections { get;}
        bool FrequencyHasSelections { get; }
        bool ConceptHasSelections { get; }      
        bool SourceHasSelections { get; }
        bool SeriestypeHasSelections { get; }
        string CollectKeyword();
        bool IsAnythingSelected { get; }
    }
}
