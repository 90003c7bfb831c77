/*
 * Converts a selections model to a Navigation, and maps the Models classification name enum onto
 * the Navigation one.
 */
using LANBEFEN.Persistence.Navigation;
using Models.Classification;
using ClassificationName = Models.Classification.ClassificationName;

namespace Magellan
{
    public interface IConverter
    {
        Navigation ConvertSelectionsModelToNavigation(SelectionsModel selections);
        Navigation.ClassificationName ConvertClassificationName(ClassificationName classificationName);
    }
}
