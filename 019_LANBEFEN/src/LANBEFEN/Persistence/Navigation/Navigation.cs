using System;
using System.Collections;
using System.Xml.Serialization;
using LANBEFEN.Application;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
	/// Summary description for Navigation.
	/// </summary>
	/// 
    [Serializable(),
    XmlInclude(typeof(Classifications)),
    XmlInclude(typeof(Preselection)),
    XmlInclude(typeof(IdPreselection))]
    public class Navigation : System.ICloneable
    {
        #region PRIVATE DATA
        private string m_name;
        private string m_description;
        private Classifications m_classifications;
        private UInt64	m_id;
        private String m_dataGroup;
        private UInt64  m_InitialDrawer;
        private String m_databaseName;
		private Int32 m_order;
        private ArrayList m_Preselections;
        private bool m_ShowKeyIndicatorFlag;
        private Int32 m_SearchLimit;

        // Init fields to default values
        private void default_initialization()
        {
			m_name = "";
            m_description = "";
            m_classifications = new Classifications();
            m_id = 0;
            m_dataGroup = null;
            m_InitialDrawer = 0;
            m_databaseName = null;
			m_order = 0;
            m_Preselections = new ArrayList();
            m_ShowKeyIndicatorFlag = false;
            // m_type and the two visibility flags are reset here as well as in their field
            // initializers.
            m_type = DataGroupType.Unspecified;
            m_DIVisible = true;
            m_WDVisible = true;
            m_SearchLimit = 0;
        }


        #endregion

#region ENUMS
        /// <summary>
        /// Enum representing the classification types.
        /// </summary>
        public enum ClassificationName
        {
            /// <summary>
            /// Values are classification IDs: getClassificationByNameEnum casts them straight to
            /// UInt64 for the lookup, so they must match the stored IDs.
            /// </summary>
            Geography = 1,
            Source = 2,
            EconomicConcept = 3,
            Industry = 4,
            Frequency = 5,
            Bank = 6,
            SeriesType = 7,
            KeyIndicator = 8,
            Company = 9,
            Product = 10,
            // The names the browser side uses for the same classifications, and the two
            // classifications (11, 12) that only it names. The lower-case set is the dictionary
            // provider's: one name per classification that series attributes are decoded with.
            SourceDatabank = Source,
            Category = EconomicConcept,
            GALTAVEXDefault = EconomicConcept,
            NAICS = Industry,
            Frequencies = Frequency,
            CLASSIFICATIONS_FREQUENCY = Frequency,
            Banks = Bank,
            TimeseriesChangedByDate = 11,
            Currency = 12,
            location = Geography,
            definition = Source,
            defaultDimension = EconomicConcept,
            industry = Industry,
            date = Frequency,
            category = Bank,
            series = SeriesType
        };

        /// <summary>
        /// Enum that tells whether the given DG has forecast, historical, 
        /// or both types of the data.
        /// </summary>
        public enum DataGroupType
        {
            Unspecified = 1,
            Historical = 2,
            Forecast = 3,
            Both = 4
        } // DataGroupType
#endregion


#region PUBLIC METHODS

        public Navigation() { default_initialization(); }

        /// <summary>
        /// Gets the classification with the specified name.
        /// </summary>
        /// <param name="name">Name of classification to get.</param>
        /// <returns>Object of type Classification.</returns>
        public Classification getClassification(String name)
        {
            Classification classification = null;
            if (classifications != null)
            {
                classification = classifications.getClassification(name);
            }
            else
            {
                throw new ApplicationException("Navigation.getClassification - classifications field is null");
            }
            return classification;
        }
        /// <summary>
        /// Gets the classification with the specified ID.
        /// </summary>
        /// <param name="id">Identifier of classification to get.</param>
        /// <returns>Object of type Classification.</returns>
        public Classification getClassificationByID(UInt64 id)
        {
            Classification classification = null;
            if (classifications != null)
            {
                classification = classifications.getClassificationByID(id);
            }
            else
            {
                throw new ApplicationException("Navigation.getClassificationByID - classifications field is null");
            }
            return classification;
        }
        // Returns a classification based on the classification type id
        // constant
        public Classification getClassificationByNameEnum(ClassificationName name)
        {
            return classifications.getClassificationByID((UInt64)name);
        }
        /// <summary>
        /// Gets the total count of classifications.
        /// </summary>
        /// <returns>Integer.</returns>
        public UInt64 getClassificationCount()
        {
            if (classifications == null) return 0;
            return (UInt64)classifications.count();
        }
        /// <summary>
        /// Gets the classification specified by the given index.
        /// </summary>
        /// <param name="index">Index of classification to retrieve.</param>
        /// <returns>Object of type Classification.</returns>
        public Classification getClassification(UInt64 index)
        {
            if (classifications == null)
            {
                throw new ApplicationException("Navigation.getClassification - classifications field is null");
            }
            else
            {
                UInt64 count = getClassificationCount();
                if (count > index)
                {
                    // The cast to int is only reached after the range check against the actual
                    // count.
                    return (Classification)classifications.classifications[(int)index];
                }
                else
                {
                    throw new ApplicationException("Navigation.getClassification - invalid index: " + index);
                }
            }
        }

        /// <summary>
        /// Returns false when either level of the classification collection is null.
        /// </summary>
        public bool Exists(ulong id)
        {
            bool retval = false;
            if (classifications != null)
                if (classifications.classifications != null)
                    foreach (Classification c in classifications)
                    {
                        if (id == c.ID)
                        {
                            retval = true;
                            break;
                        }
                    }
            return retval;
        }//Exists

        /// <summary>
        /// Determines whether this instance is valid.
        /// </summary>
        /// <returns>true if it is valid; false otherwise.</returns>
        public bool isValid()
        {
            bool passed = true;
            UInt64 nodeId = id;
            return passed;
        }//isValid
        #endregion

        #region PROPERTIES

        /// <summary>
        /// Gets or sets the name of this instance.
        /// </summary>
        /// <value>String value of node name.</value>
        public String name { get { return m_name; } set { m_name = value; } }

        /// <summary>
        /// Gets or sets the description of this instance.
        /// </summary>
        /// <value>String value of node description.</value>
        public String description { get { return m_description; } set { m_description = value; } }

        /// <summary>
        /// Returns the database identifier of this instance.
        /// </summary>
        /// <value>64-bit integer for uniquely identifying this node.</value>
        public UInt64 id { get { return m_id; } set { m_id = value; } }

        /// <summary>
        /// Returns or sets a collection of classifications associated with this node.
        /// </summary>
        public Classifications classifications { get { return m_classifications; } set { m_classifications = value; } }

        /// <summary>
        /// Gets or sets the datagroup of this node.
        /// </summary>
        /// <value>String value of node datagroup.</value>
        public String dataGroup { get { return m_dataGroup; } set { m_dataGroup = value; } }

        /// <summary>
        /// Gets the database identifier of the node to open when the exploder
        /// initially comes into view.
        /// </summary>
        /// <value>UInt64 value corresponding to a node identifier.</value>
        public UInt64 InitialDrawer { get { return m_InitialDrawer; } set { m_InitialDrawer = value; } }

        /// <summary>
        /// Gets or sets the name of the database specific to this instance.
        /// </summary>
        /// <value>String value corresponding to a database name.</value>
        public String databaseName { get { return m_databaseName; } set { m_databaseName = value; } }

        /// <summary>
        /// Gets or sets the display order of this node in the exploder.
        /// </summary>
        /// <value>Integer.</value>
        public Int32 order { get { return m_order; } set { m_order = value; } }

        /// <summary>
        /// Gets or sets the type of this instance (historical, forecast, or both).
        /// </summary>
        /// <value>DataGroupType enumerated type.</value>
        public DataGroupType typeFlag { get { return m_type; } set { m_type = value; } }
        /// <summary>
        /// The backing fields are declared next to their properties; field initializers and
        /// default_initialization both set them to the same values.
        /// </summary>
        DataGroupType m_type = DataGroupType.Unspecified;

        public bool DIVisible { get { return m_DIVisible; } set { m_DIVisible = value; } }
        bool m_DIVisible = true;

        public bool WDVisible { get { return m_WDVisible; } set { m_WDVisible = value; } }
        bool m_WDVisible = true;

        /// <summary>
        /// Gets or sets a list of pre-selections for this node.
        /// </summary>
        /// <value>Collection of Preselection objects.</value>
        public ArrayList Preselections { get { return m_Preselections; } set { m_Preselections = value; } }
        public bool ShowKeyIndicatorFlag { get { return m_ShowKeyIndicatorFlag; } set { m_ShowKeyIndicatorFlag = value; } }
        public Int32 SearchLimit { get { return m_SearchLimit; } set { m_SearchLimit = value; } }
        #endregion

        #region METHODS
        /// <summary>
        /// Sets the pre-selections.
        /// </summary>
        /// <param name="dgPreSelections">Collection of PreSelections objects (as persisted by the navigation server).</param>
        public void setPreselections(System.Collections.ArrayList dgPreSelections)
        {
            // A null argument clears Preselections to null rather than to an empty list, so
            // readers must handle null.
            if (dgPreSelections == null) 
            {
                Preselections = null;
                return;
            }
            if (Preselections == null) Preselections = new ArrayList();
            // Existing entries are replaced, not merged.
            Preselections.Clear();
            foreach (PreSelections pl in dgPreSelections)
            {
                // Converts persisted PreSelections into navigation Preselection objects, one per
                // classification, each with its node ids and include-children flags.
                Preselection p = new Preselection(pl.ClassificationID);
                if (pl.list != null)
                    foreach (PreSelection sp in pl.list)
                    {
                        IdPreselection idp = new IdPreselection(sp.NodeID, sp.IncludeChildren);
                        p.IDList.Add(idp);
                    }
                Preselections.Add(p);
            }
        }
        #endregion


        #region ICloneable Members
        /// <summary>
        /// description, order and ShowKeyIndicatorFlag are copied along with the other fields.
        /// </summary>
        public object Clone()
        {
            Navigation navigation = new Navigation();
            navigation.name = this.name;
            navigation.description = this.description;
            navigation.order = this.order;
            navigation.ShowKeyIndicatorFlag = this.ShowKeyIndicatorFlag;
            navigation.id = this.id;
            navigation.dataGroup = this.dataGroup;
            navigation.InitialDrawer = this.InitialDrawer;
            navigation.databaseName = this.databaseName;
            navigation.typeFlag = this.typeFlag;
            navigation.DIVisible = this.DIVisible;
            navigation.WDVisible = this.WDVisible;
            navigation.SearchLimit = this.SearchLimit;
            UInt64 count = this.getClassificationCount();
            if (count > 0)
            {
                for (UInt64 i = 0; i < count; i++)
                {
                    Classification classification = this.getClassification(i);
                    // Only tree and list classifications are cloned; any other Classification
                    // subtype is left out of the copy.
                    if (classification is ClassificationTree)
                        navigation.classifications.addClassification((ClassificationTree)((ClassificationTree)classification).Clone());
                    else if (classification is ClassificationList)
                        navigation.classifications.addClassification((ClassificationList)((ClassificationList)classification).Clone());
                }
            }
            // The new instance already owns an empty list, so the copies are added to it directly.
            if (Preselections != null && Preselections.Count > 0)
                foreach (Preselection preselection in Preselections)
                    navigation.Preselections.Add((Preselection)preselection.Clone());
            return navigation;
        }
        #endregion
    }//Navigation
}//LANBEFEN.Persistence.Navigation
