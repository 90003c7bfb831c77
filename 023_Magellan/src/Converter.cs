/*
 * Translates the UI's selection model into the Navigation structure sent to the server, and maps
 * UI classification names onto navigation ones. Only selections holding at least one node ID
 * become classifications. On the way out, frequency IDs are turned from virtual codes back into
 * server codes.
 */
using System;
using System.Diagnostics.Contracts;
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Persistence.Navigation;
using Magellan.Proxy;
using Models;
using Models.Classification;
using Navigation = LANBEFEN.Persistence.Navigation;

namespace Magellan
{
    /// <summary>
    /// Class that is responsible for converting one model to another.
    /// </summary>
    public class Converter : IConverter
    {
        #region

        public Navigation.Navigation ConvertSelectionsModelToNavigation(SelectionsModel selections)
        {
            var result = new Navigation.Navigation();
            foreach (SelectionModel selection in selections.Selections)
            {
                // Selections with null or empty NodeIds are skipped, so a SelectionsModel without
                // IDs yields a Navigation with no classifications.
                if (selection.NodeIds != null
                    && selection.NodeIds.Count > 0)
                {
                    // id_dict takes the enum's numeric value, not its name.
                    var classification = new Navigation.Classification
                    {
                        id_dict = (ulong)selection.ClassificationId
                    };

                    // Fills the selection held by the new classification in place, before the
                    // classification is added to the result.
                    ApplySelectionToClassificationSelection(selection, classification.selection);

                    result.classifications.addClassification(classification);
                }
            }

            return result;
        }

        #endregion

        /// <summary>
        /// Maps by name rather than by number; two UI names differ from their navigation
        /// counterparts, and any value not listed throws ArgumentOutOfRangeException.
        /// </summary>
        public Navigation.Navigation.ClassificationName ConvertClassificationName(ClassificationName classificationName)
        {
            switch (classificationName)
            {
                case ClassificationName.Category:
                    return Navigation.Navigation.ClassificationName.Category;

                case ClassificationName.Frequency:
                    return Navigation.Navigation.ClassificationName.Frequency;

                case ClassificationName.Geography:
                    return Navigation.Navigation.ClassificationName.Geography;

                case ClassificationName.SourceDatabank:
                    return Navigation.Navigation.ClassificationName.SourceDatabank;

                case ClassificationName.Industry:
                    return Navigation.Navigation.ClassificationName.Industry;

                case ClassificationName.MagellanChangesByDate:
                    return Navigation.Navigation.ClassificationName.TimeseriesChangedByDate;

                case ClassificationName.SeriesCurrency:
                    return Navigation.Navigation.ClassificationName.Currency;

                default:
                    throw new ArgumentOutOfRangeException("classificationName");
            }
        }

        #region

        /// <summary>
        /// Adds every ID first and only then translates the frequency codes, so the translation
        /// sees the full selection.
        /// </summary>
        protected static void ApplySelectionToClassificationSelection(SelectionModel selection, ClassificationSelection classificationSelection)
        {
            foreach (string id in selection.NodeIds)
            {
                classificationSelection.addSelection(id);
            }

            if (selection.ClassificationId == ClassificationName.Frequency)
                ClassificationListFrequency.TranslateVirtualFreqsToServerFreqs(classificationSelection);
        }

        #endregion
    }
}
