/*
 * Returns the classification tree named by a classification name value.
 */
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Proxy
{
    public interface IClassificationRetriever
    {
        Classification DownloadClassification(Navigation.ClassificationName classificationId);
    }
}
