/*
 * Defines plain serializable data holders: two key/value pair classes, a five-string metadata
 * record, and a globals container whose lists are built from those pairs and from int and UInt64
 * values. The pair lists act as dictionaries, so a lookup means scanning a list for a matching
 * Key, and nothing here prevents duplicate keys. The container's constructor gives each field a
 * known starting value, so a new instance holds no null list; only dbOnlineInsightMetadata starts
 * null and needs checking before use.
 */
using System;
using System.Xml.Serialization;

using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;

#pragma warning disable 0618

namespace LANBEFEN.BaseClasses
{
	#region "helper classes"
	/// <summary>
	/// Public fields and the implicit parameterless constructor let a serializer read and rebuild
	/// it; Key carries no uniqueness rule.
	/// </summary>
	[Serializable]
	public class IntStringPair
	{
		public int Key;
		public string Value;
	}
	[Serializable]
	public class BoolStringPair
	{
		public bool Key;
		public string Value;
	}
	#endregion
	/// <summary>
	/// All five members are plain strings with no initializer, so each is null until assigned.
	/// </summary>
	[Serializable]
	public class OnlineInsightMetadata
	{
		public string action;
		public string method;
		public string protocol;
		public string application;
		public string url_page;
	}
	[Serializable]
	public class DIDesktopGlobalsData
	{
		public System.Collections.Generic.List<IntStringPair> dbAttributeNames;
        public System.Collections.Generic.List<int> dbAttributesForSeriesDesc;
        public System.Collections.Generic.List<int> dbAttributesForColumns;
		public System.Collections.Generic.List<IntStringPair> dbAttr2DictName;
		public System.Collections.Generic.List<BoolStringPair> dbTrueFalseDictionary;
        public System.Collections.Generic.List<IntStringPair> dbGIRDictionary;
        public System.Collections.Generic.List<IntStringPair> dbDateFormats;
        /// <summary>
        /// Holds unsigned 64-bit values, unlike the int lists around it.
        /// </summary>
        public System.Collections.Generic.List<UInt64> dbClassificationsWithNodesDescriptions;
        public System.Collections.Generic.List<int> dbAvailableDITools;
        public bool dbShowTypeH;
        public string dbTypeH;
        public System.Collections.Generic.List<int> dbSIAttributesForDownload;
        public int dbGraphPreviewObs;
        public System.Collections.Generic.List<IntStringPair> dbDateSpanUnits;
        public System.Collections.Generic.List<IntStringPair> dbSeasonalAdjustmentDictionary;
        public int dbGlobalDG_Id;
        public string dbGlobalDG_Name;
        public int dbMaxSeriesIndexCount;
        public int dbSITickerMinLen;
        public int dbSITickerMaxLen;
        public int dbSISedolLen;
        public int dbSIIsinLen;
        public int dbSICusipLen;
		public int dbFavorites_MaxNodesBound;
		public bool dbNewsAtStartup;
		public OnlineInsightMetadata dbOnlineInsightMetadata;
		/// <summary>
		/// Gives each list an empty instance and each scalar zero, false or an empty string, so
		/// readers can iterate the lists without null checks.
		/// </summary>
		public DIDesktopGlobalsData()
		{
            this.dbAttributeNames = new System.Collections.Generic.List<IntStringPair>();
            this.dbAttributesForSeriesDesc = new System.Collections.Generic.List<int>();
            this.dbAttributesForColumns = new System.Collections.Generic.List<int>();
            this.dbAttr2DictName = new System.Collections.Generic.List<IntStringPair>();
            this.dbTrueFalseDictionary = new System.Collections.Generic.List<BoolStringPair>();
			this.dbGIRDictionary = new System.Collections.Generic.List<IntStringPair>();
			this.dbDateFormats = new System.Collections.Generic.List<IntStringPair>();
			this.dbClassificationsWithNodesDescriptions = new System.Collections.Generic.List<UInt64>();
			this.dbAvailableDITools = new System.Collections.Generic.List<int>();
			this.dbShowTypeH = false;
			this.dbTypeH = "";
			this.dbSIAttributesForDownload = new System.Collections.Generic.List<int>();
			this.dbGraphPreviewObs = 0;
			this.dbSeasonalAdjustmentDictionary = new System.Collections.Generic.List<IntStringPair>();
			this.dbDateSpanUnits = new System.Collections.Generic.List<IntStringPair>();
			this.dbGlobalDG_Id = 0;
			this.dbGlobalDG_Name = "";
			this.dbMaxSeriesIndexCount = 0;
			this.dbSITickerMinLen = 0;
			this.dbSITickerMaxLen = 0;
			this.dbSISedolLen = 0;
			this.dbSIIsinLen = 0;
			this.dbSICusipLen = 0;
            this.dbFavorites_MaxNodesBound = 0;
			this.dbNewsAtStartup = false;
			// The only reference field left null here.
			this.dbOnlineInsightMetadata = null;
		}
	}
}
