/*
 * Request for a favorites operation: Option picks the operation, and the other fields carry
 * whichever dataset, dataset list, timeseries options or tree that operation needs.
 */
namespace LANBEFEN.Application
{
    using LANBEFEN.Persistence.Navigation;
    using LANBEFEN.Timeseries;
    using System;
    using System.Collections;
    using System.Xml.Serialization;

    [Serializable]
    public class FavoritesRequest
    {
        public bool details = true;
        public RequestOption Option;
        public ArrayList listOfDatasets;
        public FavoritesDataset dataset;
        public TimeseriesOptions tso;
        public FavoritesTree tree;

        /// <summary>
        /// Maps Option to its name; Unspecified and any value outside the enum yield the empty
        /// string.
        /// </summary>
        public string info()
        {
            string str = "";
            switch (this.Option)
            {
                case RequestOption.Unspecified:
                    return str;

                case RequestOption.GetFavoritesTree:
                    return "GetFavoritesTree";

                case RequestOption.GetDataset:
                    return "GetDataset";

                case RequestOption.SaveFavorites:
                    return "SaveFavorites";

                case RequestOption.AddFavorites:
                    return "AddFavorites";
            }
            return str;
        }

        /// <summary>
        /// Serialized under the XML type name RequestOptionFR, which keeps it apart from other
        /// types named RequestOption in the same schema.
        /// </summary>
        [XmlType(TypeName="RequestOptionFR")]
        public enum RequestOption
        {
            Unspecified,
            GetFavoritesTree,
            GetDataset,
            SaveFavorites,
            AddFavorites
        }
    }
}
