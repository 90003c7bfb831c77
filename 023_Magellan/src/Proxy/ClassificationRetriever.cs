/*
 * Fetches one classification by ID through IMagellanProxy: it wraps a stub Classification holding
 * only the ID in a Navigation request, sends that to GetClassificationsInfo, and picks the
 * matching entry out of the Navigation that comes back.
 */
using System;
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Proxy
{
    public class ClassificationRetriever : IClassificationRetriever
    {
        protected readonly IMagellanProxy _magellanProxy;

        public ClassificationRetriever(IMagellanProxy magellanProxy)
        {
            if (magellanProxy == null)
            {
                throw new System.ArgumentNullException("magellanProxy");
            }

            _magellanProxy = magellanProxy;
        }

        public LANBEFEN.Persistence.Navigation.Classification DownloadClassification(LANBEFEN.Persistence.Navigation.Navigation.ClassificationName classificationId)
        {
            var clystId = (LANBEFEN.Persistence.Navigation.Navigation.ClassificationName)classificationId;
            
            // Only ID is set on this stub; the proxy's response supplies the rest, and the lookup
            // below uses the same ID, so the returned object comes from the response rather than
            // from this request.
            var currentClassification = new Classification() { ID = (ulong)clystId };
            var retrievedClassifications = new Navigation();
            retrievedClassifications.classifications.addClassification(currentClassification);

            retrievedClassifications = _magellanProxy.GetClassificationsInfo(retrievedClassifications);

            currentClassification = retrievedClassifications.classifications.getClassificationByID((ulong)clystId);

            return currentClassification;
        }
    }
}
