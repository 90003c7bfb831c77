/*
 * Holds the state of a search panel: a free-text keyword, five classification trees (geography,
 * source, concept, frequency and series type), Historical and Forecast switches, and
 * per-classification lists of Inline text summarizing selections. Assigning the geography, source,
 * concept or frequency tree subscribes a handler to each of its nodes. When a node raises
 * IsCheckedWithoutParentUpdating, that handler publishes FilterSelectionUpdated with its
 * classification through the Prism event aggregator, and Historical and Forecast publish
 * SeriesType the same way. CollectSelectionsExcept asks the tree helper for each tree's selected
 * node ids, while ApplyVisibleNodes hands a visible-node list back to it. The event aggregator and
 * ISearchModelValidator are fetched from ServiceLocator.Current at the moment of use, so they must
 * be registered before these members run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Documents;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.ServiceLocation;
using Models.Classification;

namespace Models
{
    public class SearchModel : INotifyPropertyChanged, ISearchModel
    {
        /// <summary>
        /// Placeholder keyword text. KeywordIsValid rejects it just like a blank keyword, so it
        /// never appears in CollectKeyword's result and never makes IsAnythingSelected true.
        /// </summary>
        public const string DefKeyword = "Type your keyword";

        private string _keyword;

        private ObservableCollection<ClassificationItemModel> _geography;
        private ObservableCollection<ClassificationItemModel> _source; 
        private ObservableCollection<ClassificationItemModel> _concept;
        private ObservableCollection<ClassificationItemModel> _frequency;
        private ObservableCollection<ClassificationItemModel> _seriesType;
        private bool _historical;
        private bool _forecast;
        private string _keywordInstruction;
        private string _filtersInstruction;
        private string _resultsCountDescription;
        private int _geographySelectionCount;
        private int _sourceSelectionCount;
        private ulong _count;
        /// <summary>
        /// Inline runs supplied through the write-only Selections setters. Each field stores the
        /// caller's own list instance, so the Clear methods below empty that list for every holder
        /// of the reference.
        /// </summary>
        private List<Inline> _geographySelections;
        private List<Inline> _sourceSelections;
        private List<Inline> _conceptSelections;
        private List<Inline> _frequencySelections;
        private List<Inline> _seriesTypeSelections;
        private bool _geoHasSelections;
        private bool _frequencyHasSelections;
        private bool _conceptHasSelections;
        private bool _sourceHasSelections;
        private bool _seriestypeHasSelections;

        /// <summary>
        /// Defaults to a new TreeHelper for the parameterless constructor; the other constructor
        /// replaces it.
        /// </summary>
        private readonly ITreeHelper _treeHelper = new TreeHelper();

        #region Constructor

        public SearchModel()
        {
        }

        /// <summary>
        /// Rejects null so that every tree operation has a helper to call.
        /// </summary>
        public SearchModel(ITreeHelper treeHelper)
        {
            if (treeHelper == null)
            {
                throw new ArgumentNullException("treeHelper");
            }

            _treeHelper = treeHelper;
        }

        #endregion // Constructor

        #region Public Properties

        /// <summary>
        /// Sets and gets the Keyword property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string Keyword
        {
            get
            {
                return _keyword;
            }
            set
            {
                if (_keyword == value) 
                {
                    return;
                }

                _keyword = value;
                OnPropertyChanged("Keyword");
                // Runs after the Keyword notification, so a typed keyword alone can make
                // IsAnythingSelected true once the validator accepts it.
                UpdateIsAnythingSelected();
            }
        }

        public ObservableCollection<ClassificationItemModel> Geography
        {
            get { return _geography; }
            // The reference check stops a repeated assignment of the same collection from
            // subscribing its nodes twice. Only the nodes present at this moment get the handler.
            // A null collection throws inside AttachPropertyChangedEventRecursively before
            // Geography is announced.
            set
            {
                if (ReferenceEquals(_geography, value))
                {
                    return;
                }

                _geography = value;
                AttachPropertyChangedEventRecursively(_geography, IsCheckedPropertyChangedGeo);
                OnPropertyChanged("Geography");
            }
        }

        public ObservableCollection<ClassificationItemModel> Source 
        {
            get { return _source; }
            // Same pattern as Geography, with the attached handler publishing
            // ClassificationName.Source.
            set
            {
                if (ReferenceEquals(_source, value))
                {
                    return;
                }

                _source = value;
                AttachPropertyChangedEventRecursively(_source, IsCheckedPropertyChangedSource);
                OnPropertyChanged("Source");
            }
        }

        public ObservableCollection<ClassificationItemModel> Concept 
        {
            get { return _concept; }
            // Same pattern as Geography, with the attached handler publishing
            // ClassificationName.Concept.
            set
            {
                if (ReferenceEquals(_concept, value))
                {
                    return;
                }

                _concept = value;
                AttachPropertyChangedEventRecursively(_concept, IsCheckedPropertyChangedConcept);
                OnPropertyChanged("Concept");
            }
        }

        public ObservableCollection<ClassificationItemModel> Frequency
        {
            get { return _frequency; }
            // Same pattern as Geography, with the attached handler publishing
            // ClassificationName.Frequency.
            set
            {
                if (ReferenceEquals(_frequency, value))
                {
                    return;
                }

                _frequency = value;
                AttachPropertyChangedEventRecursively(_frequency, IsCheckedPropertyChangedFrequency);
                OnPropertyChanged("Frequency");
            }
        }

        public ObservableCollection<ClassificationItemModel> SeriesType
        {
            get { return _seriesType; }
            // No node handler is attached here. Series-type changes are published by the
            // Historical and Forecast setters instead.
            set
            {
                if (ReferenceEquals(_seriesType, value))
                {
                    return;
                }

                _seriesType = value;
                OnPropertyChanged("SeriesType");
            }
        }

        public bool Historical
        {
            get { return _historical; }
            set
            {
                if (_historical == value)
                {
                    return;
                }

                // Checks or unchecks the first node named Historical and the first named Archive,
                // each with its whole subtree. If SeriesType is null or lacks such a node, that
                // step does nothing, but the notifications and the event still go out.
                _historical = value;
                
                SelectSubTreeWithNode(SeriesType, "Historical", _historical);
                SelectSubTreeWithNode(SeriesType, "Archive", _historical);

                // SeriesType is announced as changed so that bindings reread the tree whose check
                // marks were just altered.
                OnPropertyChanged("SeriesType");
                OnPropertyChanged("Historical");
                ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.SeriesType);            
            }
        }

        public bool Forecast
        {
            get { return _forecast; }
            set
            {
                if (_forecast == value)
                {
                    return;
                }

                // Only the Forecast subtree is toggled; the rest follows the same sequence as
                // Historical.
                _forecast = value;
                SelectSubTreeWithNode(SeriesType, "Forecast", _forecast);             
                OnPropertyChanged("SeriesType");
                OnPropertyChanged("Forecast");
                ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.SeriesType);            
            }
        }

        public ObservableCollection<ClassificationItemModel> SeriesTypeFilter
        {
            // Builds two new items from the Historical and Forecast flags on every read. Checking
            // one of these items does not write back to the flags.
            get
            {
                var historical = new ClassificationItemModel
                                     {
                                         IsChecked = Historical,
                                         MenuText = "Historical"
                                     };

                var pro = new ClassificationItemModel
                              {
                                  IsChecked = Forecast,
                                  MenuText = "Forecast"
                              };

                return new ObservableCollection<ClassificationItemModel> {historical, pro};
            }
        }

        public string KeywordInstruction
        {
            get
            {
                return _keywordInstruction;
            }

            set
            {
                if (value == _keywordInstruction)
                {
                    return;
                }

                _keywordInstruction = value;
                OnPropertyChanged("KeywordInstruction");
            }
        }

        public string FiltersInstruction
        {
            get
            {
                return _filtersInstruction;
            }

            set
            {
                if (value == _filtersInstruction)
                {
                    return;
                }

                _filtersInstruction = value;
                OnPropertyChanged("FiltersInstruction");
            }
        }

        public string ResultsCountDescription
        {
            get
            {
                return _resultsCountDescription;
            }

            set
            {
                if (value == _resultsCountDescription)
                {
                    return;
                }

                _resultsCountDescription = value;
                OnPropertyChanged("ResultsCountDescription");
            }
        }

        public int GeographySelectionCount 
        {
            get
            {
                return _geographySelectionCount;
            }

            set
            {
                if (value == _geographySelectionCount)
                {
                    return;
                }

                _geographySelectionCount = value;
                OnPropertyChanged("GeographySelectionCount");
            }
        }

        public int SourceSelectionCount
        {
            get
            {
                return _sourceSelectionCount;
            }

            set
            {
                if (value == _sourceSelectionCount)
                {
                    return;
                }

                _sourceSelectionCount = value;
                OnPropertyChanged("SourceSelectionCount");
            }
        }

        public ulong Count
        {
            get { return _count; }
            // There is no equality guard, so every assignment raises PropertyChanged, even with
            // the same value.
            set
            {
                _count = value;
                OnPropertyChanged("Count");
            }
        }

        #endregion // Properties

        #region  Methods

        /// <summary>
        /// Returns one SelectionModel per classification, always in the order Geography, Source,
        /// Concept, Frequency, SeriesType, minus the one named by the argument. Passing Frequency
        /// yields four entries (Geography, Source, Concept, SeriesType), and passing null yields
        /// all five. Each NodeIds list comes from the tree helper walking the tree returned by
        /// GetClassificationModel.
        /// </summary>
        public SelectionsModel CollectSelectionsExcept(ClassificationName? classificationName)
        {
            var newSelections = new SelectionsModel {Selections = new List<SelectionModel>()};
            var cleanClassification = new List<ClassificationName>
                {
                    ClassificationName.Geography,
                    ClassificationName.Source,
                    ClassificationName.Concept,
                    ClassificationName.Frequency,
                    ClassificationName.SeriesType
                };

            // Remove drops the single matching entry. A value outside the five names finds
            // nothing, so the list stays unchanged.
            if (classificationName != null)
                cleanClassification.Remove(classificationName.Value);

            foreach (var node in cleanClassification)
            {
                newSelections.Selections.Add(new SelectionModel
                {
                    ClassificationId = node,
                    NodeIds = _treeHelper.CollectSelectedNodesRecursive(GetClassificationModel(node))
                });
            }

            return newSelections;
        }       

        /// <summary>
        /// Returns the full top-level collection for each classification, Frequency included; any
        /// other name maps to null.
        /// </summary>
        private IEnumerable<ClassificationItemModel> GetClassificationModel(ClassificationName classificationName)
        {
            switch(classificationName)
            {
                case ClassificationName.Geography:
                    return Geography;
                case ClassificationName.Source:
                    return Source;
                case ClassificationName.Concept:
                    return Concept;
                case ClassificationName.Frequency:
                    return Frequency;
                case ClassificationName.SeriesType:
                    return SeriesType;
                default:
                    return null;
            }
        }

        /// <summary>
        /// The null argument means no classification is excluded.
        /// </summary>
        public SelectionsModel CollectSelections()
        {
            return CollectSelectionsExcept(null);
        }

        /// <summary>
        /// Returns the raw, untrimmed Keyword, or null when the validator rejects it as blank,
        /// whitespace-only or equal to DefKeyword.
        /// </summary>
        public string CollectKeyword()
        {
            var keyword = ServiceLocator.Current.GetInstance<ISearchModelValidator>().KeywordIsValid(Keyword, DefKeyword) ? Keyword : null;
            return keyword;
        } 
        
        #endregion // Methods

        /// <summary>
        /// Wrapping the found node in a one-item collection lets the helper's recursive setter
        /// start at that node, so only the node and its descendants change. A name that is not
        /// found makes this a silent no-op.
        /// </summary>
        private void SelectSubTreeWithNode(IEnumerable<ClassificationItemModel> root, string nodeName, bool isChecked)
        {
            var xx = FindNodeByNameRecursive(root, nodeName);

            if (xx == null) return;

           _treeHelper.SetIsCheckedRecursive(new ObservableCollection<ClassificationItemModel> {xx}, isChecked);
        }

        /// <summary>
        /// Searches depth-first, pre-order, for an exact, case-sensitive MenuText match, and the
        /// first hit wins. Example: with roots [A, B] where A has children [X, Forecast], A fails,
        /// the search descends into A's children, X fails, Forecast matches, and the loop breaks
        /// before B is visited. A null root or a null name returns null, and null nodes are
        /// skipped.
        /// </summary>
        internal static ClassificationItemModel FindNodeByNameRecursive(IEnumerable<ClassificationItemModel> root, string nodeName)
        {
            if (root == null)
            {
                return null;
            }

            if (nodeName == null)
            {
                return null;
            }
			
            ClassificationItemModel result = null;

            // Uses the sequence as a list when it already is one; otherwise it copies it once.
            var rootList = root as IList<ClassificationItemModel> ?? root.ToList();

			foreach (var node in rootList.Where(node => node != null)) 
            {
				if (node.MenuText == nodeName)
                {
					result = node;
					break;
				}
				
				// A null Children collection makes the recursive call return null, so leaf nodes
				// end the descent.
				result = FindNodeByNameRecursive(node.Children, nodeName);

				if (result != null)
                {
					break;
				}
			}
			return result;
		}

        #region Property changed notification

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// A null name throws instead of raising an event with no property name.
        /// </summary>
        private void OnPropertyChanged(string propertyname)
        {
            if (propertyname == null)
            {
                throw new ArgumentNullException("propertyname");
            }

            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }

        #endregion

        /// <summary>
        /// Throws on null. Otherwise it passes the matching tree and the node ids to the tree
        /// helper, which applies the visibility.
        /// </summary>
        public void ApplyVisibleNodes(SelectionModel visibleNodes)
        {
            if (visibleNodes == null)
            {
                throw new ArgumentNullException("visibleNodes");
            }

            _treeHelper.ApplyNodesVisibility(GetClassification(visibleNodes.ClassificationId), visibleNodes.NodeIds);
        }

        /// <summary>
        /// Differs from GetClassificationModel only for Frequency. Visibility is applied to the
        /// children of the first Frequency root rather than to the top collection, and a null or
        /// empty Frequency tree gives null.
        /// </summary>
        private ObservableCollection<ClassificationItemModel> GetClassification(ClassificationName classificationName)
        {
            switch (classificationName)
            {
                case ClassificationName.Geography:
                    return Geography;
                case ClassificationName.Source:
                    return Source;
                case ClassificationName.Concept:
                    return Concept;
                case ClassificationName.Frequency:
                    return (Frequency != null && Frequency.Count > 0) ? Frequency[0].Children : null;
                case ClassificationName.SeriesType:
                    return SeriesType;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Subscribes the handler to every non-null node at every depth. A null handler makes this
        /// a no-op, while a null items collection throws from Where.
        /// </summary>
        private static void AttachPropertyChangedEventRecursively(IEnumerable<ClassificationItemModel> items, PropertyChangedEventHandler isCheckedPropertyChanged)
        {
            if (isCheckedPropertyChanged == null)
            {
                return;
            }

            foreach (var node in items.Where(cim => cim != null))
            {
                node.PropertyChanged += isCheckedPropertyChanged;

                if (node.Children != null)
                {
                    AttachPropertyChangedEventRecursively(node.Children, isCheckedPropertyChanged);
                }
            }
        }


        #region update Filter Visible data

        /// <summary>
        /// A node raises many property changes, but only IsCheckedWithoutParentUpdating is turned
        /// into an event. The sender is not inspected, so any node in the Geography tree publishes
        /// Geography.
        /// </summary>
        private void IsCheckedPropertyChangedGeo(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != "IsCheckedWithoutParentUpdating")
            {
                return;
            }

            ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.Geography);            
        }

        /// <summary>
        /// Same filter as the Geography handler; publishes Source.
        /// </summary>
        private void IsCheckedPropertyChangedSource(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != "IsCheckedWithoutParentUpdating")
            {
                return;
            }

            ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.Source);            
        }
        
        /// <summary>
        /// Same filter as the Geography handler; publishes Concept.
        /// </summary>
        private void IsCheckedPropertyChangedConcept(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != "IsCheckedWithoutParentUpdating")
            {
                return;
            }

            ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.Concept);            
        }
        
        /// <summary>
        /// Same filter as the Geography handler; publishes Frequency.
        /// </summary>
        private void IsCheckedPropertyChangedFrequency(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != "IsCheckedWithoutParentUpdating")
            {
                return;
            }

            ServiceLocator.Current.GetInstance<IEventAggregator>().GetEvent<FilterSelectionUpdated>().Publish(ClassificationName.Frequency);            
        }
        #endregion

        /// <summary>
        /// Concatenates the five lists in a fixed order (Geography, Source, Concept, Frequency,
        /// series type), skipping null ones. A new list is built on every read.
        /// </summary>
        public List<Inline> Selections
        {
            get
            {
                var list = new List<Inline>();

                if (_geographySelections != null) list.AddRange(_geographySelections);
                if (_sourceSelections != null) list.AddRange(_sourceSelections);
                if (_conceptSelections != null) list.AddRange(_conceptSelections);
                if (_frequencySelections != null) list.AddRange(_frequencySelections);
                if (_seriesTypeSelections != null) list.AddRange(_seriesTypeSelections);
                return list;
            }
        }

        /// <summary>
        /// Returns false for both a null list and an empty one.
        /// </summary>
        private bool ListNotEmpty(List<Inline> list)
        {
            return (list != null && list.Count > 0);
        }

        public List<Inline> GeographySelections
        {
            // Write-only setter; storing the list also derives GeoHasSelections. Null or an empty
            // list gives false, and one Inline gives true. The four setters below follow the same
            // rule for their own flags.
            set
            {
                _geographySelections = value;
                GeoHasSelections = ListNotEmpty(_geographySelections);
            }
        }

        public List<Inline> SourceSelections
        {
            set
            {
                _sourceSelections = value;
                SourceHasSelections = ListNotEmpty(_sourceSelections);
            }
        }

        public List<Inline> ConceptSelections
        {
            set
            {
                _conceptSelections = value;
                ConceptHasSelections = ListNotEmpty(_conceptSelections);
            }
        }
        public List<Inline> FrequencySelections
        {
            set
            {
                _frequencySelections = value;
                FrequencyHasSelections = ListNotEmpty(_frequencySelections);
            }
        }
        public List<Inline> SeriestypeSelections
        {
            set
            {
                _seriesTypeSelections = value;
                SeriestypeHasSelections = ListNotEmpty(_seriesTypeSelections);
            }
        }

        /// <summary>
        /// Empties the stored list in place rather than dropping it, then clears the flag. Nothing
        /// happens if no list has been set. The four Clear methods below work the same way.
        /// </summary>
        public void ClearSourceSelection()
        {
            if (_sourceSelections == null) return;
            _sourceSelections.Clear();
            SourceHasSelections = false;
        }

        public void ClearGeoSelection()
        {
            if (_geographySelections == null) return;
            _geographySelections.Clear();
            GeoHasSelections = false;
        }

        public void ClearFrequencySelection()
        {
            if (_frequencySelections == null) return;
            _frequencySelections.Clear();
            FrequencyHasSelections = false;
        }

        public void ClearConceptSelection()
        {
            if (_conceptSelections == null) return;
            _conceptSelections.Clear();
            ConceptHasSelections = false;
        }

        public void ClearSeriesTypeSelection()
        {
            if (_seriesTypeSelections == null) return;
            _seriesTypeSelections.Clear();
            SeriestypeHasSelections = false;
        }

        /// <summary>
        /// Every HasSelections setter recomputes IsAnythingSelected after its own notification, and
        /// only when its value actually changes.
        /// </summary>
        public bool GeoHasSelections
        {
            get { return _geoHasSelections; }
            set { if (_geoHasSelections == value) return;
            _geoHasSelections = value;
            OnPropertyChanged("GeoHasSelections");
            UpdateIsAnythingSelected();
            }
        }

        public bool FrequencyHasSelections
        {
            get { return _frequencyHasSelections; }
            set { if (_frequencyHasSelections == value) return;
            _frequencyHasSelections = value;
            OnPropertyChanged("FrequencyHasSelections");
            UpdateIsAnythingSelected();
            }
        }

        public bool ConceptHasSelections
        {
            get { return _conceptHasSelections; }
            set { if (_conceptHasSelections == value) return;
            _conceptHasSelections = value;
            OnPropertyChanged("ConceptHasSelections");
            UpdateIsAnythingSelected();
            }
        }

        public bool SourceHasSelections
        {
            get { return _sourceHasSelections; }
            set { if (_sourceHasSelections == value) return;
            _sourceHasSelections = value;
            OnPropertyChanged("SourceHasSelections");
            UpdateIsAnythingSelected();
            }
        }

        public bool SeriestypeHasSelections
        {
            get { return _seriestypeHasSelections; }
            set { if (_seriestypeHasSelections == value) return;
            _seriestypeHasSelections = value;
            OnPropertyChanged("SeriestypeHasSelections");
            UpdateIsAnythingSelected();
            }
        }

        #region is anything selected
        /// <summary>
        /// Derived state written by UpdateIsAnythingSelected; the guard keeps repeated equal
        /// results from raising events.
        /// </summary>
        private bool _isAnythingSelected;
        public bool IsAnythingSelected
        {
            get { return _isAnythingSelected; }
            set
            {
                if (value == _isAnythingSelected)
                {
                    return;
                }

                _isAnythingSelected = value;
                OnPropertyChanged("IsAnythingSelected");
            }
        }

        /// <summary>
        /// Updates IsAnythingSelected from the current filter selections and the keyword.
        /// </summary>
        private void UpdateIsAnythingSelected()
        {
            // Example: with all five flags false and Keyword equal to DefKeyword, the result is
            // false. The same flags with Keyword "gdp" give true, as does any single true flag
            // regardless of the keyword.
            var validator = ServiceLocator.Current.GetInstance<ISearchModelValidator>();

            IsAnythingSelected = GeoHasSelections || SourceHasSelections || ConceptHasSelections || FrequencyHasSelections || SeriestypeHasSelections
                || validator.KeywordIsValid(Keyword, DefKeyword);
        }

        #endregion
    }
}
