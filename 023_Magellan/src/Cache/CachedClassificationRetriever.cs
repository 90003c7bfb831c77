/*
 * Returns a classification tree from a local cache folder when the proxy's cached-object list has
 * an entry for it whose file exists. Otherwise it downloads the tree through the wrapped retriever
 * and stores that classification's binary form, fetched from the proxy, in the folder. Before
 * writing a new file, it deletes earlier files that share the new file's name apart from its
 * trailing timestamp, where they can be deleted. The cache folder is created on demand whenever
 * its path is asked for, so neither reading nor writing needs it to exist beforehand.
 */
using System;
using System.Linq;
using System.Reflection;
using DI.Classes;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.Persistence.Navigation;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Magellan.Proxy;
using log4net;

namespace Magellan.Cache
{
    internal class CachedClassificationRetriever : ICachedClassificationRetriever
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly IClassificationRetriever _classificationRetriever;
        private readonly IMagellanProxy _magellanProxy;

        public CachedClassificationRetriever(IClassificationRetriever classificationRetriever, IMagellanProxy magellanProxy)
        {
            _classificationRetriever = classificationRetriever;
            _magellanProxy = magellanProxy;
        }

        public Classification DownloadClassification(Navigation.ClassificationName classificationId)
        {
            // LoadObject yields null when no cache entry matches or when the matching entry's file
            // is missing, and that null sends control to the download below.
            Classification navigationTree = (Classification)LoadObject((ulong)classificationId, CachedObjectType.eClassificationObject);
            if (navigationTree == null)
            {
                navigationTree = _classificationRetriever.DownloadClassification(classificationId);
                // Only a downloaded tree is written back to the cache, so a tree loaded from the
                // cache is never rewritten.
                UpdateCache(navigationTree);
            }

            return navigationTree;
        }

        private void UpdateCache(Classification classification)
        {
            string folderPath = GetApplicationDataFolderForCache();
            string currentFilePath = System.IO.Path.Combine(folderPath, classification.FileName);
            // A file with this exact name, timestamp included, means the cache already holds this
            // version, so nothing is deleted or fetched.
            if (System.IO.File.Exists(currentFilePath))
            {
                return;
            }

            // FileName must end with the timestamp and be at least as long, or Substring throws;
            // with FileName "abc123" and timestamp "123" the prefix becomes "abc" and then
            // "abc???", and each "?" matches one character.
            string prefix = classification.FileName.Substring(0, classification.FileName.Length - classification.timestamp.Length);
            for (int i = 0; i < classification.timestamp.Length; i++)
            {
                prefix += "?";
            }
            // The current file does not exist at this point, so the matches are only other
            // versions sharing the stem and the timestamp length.
            string[] oldfilepaths = System.IO.Directory.GetFiles(folderPath, prefix, System.IO.SearchOption.TopDirectoryOnly);
            if (oldfilepaths.Length > 0)
            {
                foreach (string filepath in oldfilepaths)
                {
                    try
                    {
                        // GetFiles returns full paths, and Path.Combine returns its second
                        // argument unchanged when that argument is rooted, so the match's path
                        // itself is deleted.
                        System.IO.File.Delete(System.IO.Path.Combine(folderPath, filepath));
                    }
                    catch
                    {
                        //not all the files will be deletable -
                        //some may be already opened in memory tree structures.
                    }
                }
            }
            // The binary form is fetched by the classification's ID only after old files are
            // cleared, and it is written byte for byte without conversion.
            BinaryFileResponse resp = _magellanProxy.GetClassificationInfoBinary(classification.ID);
            try
            {
                // FileMode.Create makes the file or truncates it; an error here is logged and not
                // rethrown, so the caller still gets the downloaded tree.
                System.IO.FileStream fs = new System.IO.FileStream(currentFilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                fs.Write(resp.BinaryContent, 0, resp.BinaryContent.Length);
                fs.Close();
            }
            catch (Exception ex)
            {
                Log.Error("UpdateCache", ex);
            }
        }

        private object LoadObject(ulong cachedId, CachedObjectType cashedType)
        {
            // Select is lazy, so FirstOrDefault reads the file of the first entry matching both ID
            // and type only; if that file is missing the result is null, and later matching
            // entries are not tried.
            return _magellanProxy
                .cachedObjectInfoCollection.cachedObjects
                .Where(objInfo => objInfo.classificationID == cachedId && cashedType == objInfo.cachedObjectType)
                .Select(objInfo => LoadCacheObject(objInfo))
                .FirstOrDefault();
        }

        /// <summary>
        /// Reads the named file from the cache folder and returns the Body of what DecompressBody
        /// produces, or null when the file is absent.
        /// </summary>
        private static object LoadCacheObject(CachedObjectInfo objInfo)
        {
            string filename = objInfo.filename;
            string fullFilename = System.IO.Path.Combine(GetApplicationDataFolderForCache(), filename);

            object resultObject = null;

            if (System.IO.File.Exists(fullFilename))
            {
                System.IO.FileStream fs = new System.IO.FileStream(fullFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                resultObject = XmlSerializable.DecompressBody(fs).Body;
                fs.Close();
            }

            return resultObject;
        }

        /// <summary>
        /// Called on every read and write, so a deleted cache folder is recreated before it is next
        /// used.
        /// </summary>
        private static string GetApplicationDataFolderForCache()
        {
            string folderName = PathRetriever.GetCacheFolderPath();
            if (!System.IO.Directory.Exists(folderName))
            {
                System.IO.Directory.CreateDirectory(folderName);
            }

            return folderName;
        }
    }
}
