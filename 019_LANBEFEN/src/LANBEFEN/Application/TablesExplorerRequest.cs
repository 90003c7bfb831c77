/*
 * Serializable request telling a tables explorer what to fetch: an Option plus node, table,
 * version and frequency ids, download options for mnemonics and footnotes, and whether hidden tree
 * nodes are wanted. info() turns the request into a short text label.
 */
using System;

namespace LANBEFEN.Application
{
    [Serializable]
    public class TablesExplorerRequest
    {
        /// <summary>
        /// The XmlType attribute gives the nested enum its own XML type name, RequestOptionTER.
        /// </summary>
        [System.Xml.Serialization.XmlType(TypeName = "RequestOptionTER")]
        public enum RequestOption 
        {
            /// <summary>
            /// A new request's Option defaults to Unspecified, since that is the zero value.
            /// </summary>
            Unspecified=0,
            GetTree,
            GetTableNames,
            GetTable,
            GetFootnotes,
            GetMnemonics
        };
        public RequestOption Option;
        public int NodeId;
        public int TableId;
        public int VersionId;
        public int FrequencyId;

        public ZALVINOR.PressReleaseTables.MnemonicsDownloadOption MnemonicsOption;
        public ZALVINOR.PressReleaseTables.FootnotesDownloadOption FootnotesOption;

        /// <summary>
        /// Whether the Tree should show the invisible nodes.
        /// </summary>
        public bool InvisibleNodes;

        public TablesExplorerRequest() { }

        /// <summary>
        /// Only GetTableNames and GetTable append an id, e.g. TableId 5 gives "GetTable:5";
        /// Unspecified matches no case, so the result is an empty string.
        /// </summary>
        public string info()
        {
            string info = "";
            switch (Option)
            {
                case RequestOption.GetTree:
                    info = "GetTable";
                    break;

                case RequestOption.GetTableNames:
                    info = "GetTableNames:" + NodeId;
                    break;

                case RequestOption.GetFootnotes:
                    info = "GetFootnotes";
                    break;

                case RequestOption.GetMnemonics:
                    info = "GetMnemonics";
                    break;

                case RequestOption.GetTable:
                    info = "GetTable:" + TableId;
                    break;
            }
            return info;
        }
    }
}
