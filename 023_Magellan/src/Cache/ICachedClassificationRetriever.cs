/*
 * Declares the one call that returns a classification tree for a classification name.
 */
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Cache
{
    public interface ICachedClassificationRetriever
    {
        Classification DownloadClassification(Navigation.ClassificationName classificationId);
    }
}
