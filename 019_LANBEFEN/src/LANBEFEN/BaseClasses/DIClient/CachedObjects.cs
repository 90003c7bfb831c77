using System;
using LANBEFEN.BaseClasses.DIClient;

#pragma warning disable 1591

namespace LANBEFEN.BaseClasses.DIClient
{
    /// <summary>
    /// Tree's information for one cached object
    /// </summary>
    [Serializable()]
    public class CachedObjectInfo
    {
        public string name;		// informational
        public UInt64 classificationID;		// node's ID
        /// <summary>
        /// Stored as a string holding a tick count rather than as a DateTime, so readers must parse
        /// it back before comparing times.
        /// </summary>
        public string timestamp;// time object was stored (in ticks)
        public string filename; // name of file object is stored in
        public CachedObjectType cachedObjectType;	//type of object cached
        
        public CachedObjectInfo()
        {
        }
    }

    /// <summary>
    /// A collection of CachedObjectInfo objects, one for each node in a "tree",
    /// allows Navigation's users to keep track of what's been cached and their locations
    /// </summary>
    [Serializable()]
    public class CachedObjectInfoCollection
    {
        public string bucket;	// info, informational
        public UInt64 bucketID;	// info, informational
        public string databaseName; // db queries run against, hint to cache store
        /// <summary>
        /// One entry per node of the tree; null until filled, since the constructor leaves every
        /// field at its default.
        /// </summary>
        public CachedObjectInfo[] cachedObjects;
        
        public CachedObjectInfoCollection()
        {
        }
    }

}
