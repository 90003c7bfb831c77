/*
 * Holds a list of DataGroup objects plus an int active, starting with an empty list and active 0.
 * GetDatagroup finds a group by id, and GetClassifications uses it to gather the classification
 * ids of several groups into one list.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;
    using System.Collections;
    using System.Xml.Serialization;

    [Serializable, XmlInclude(typeof(DataGroup)), XmlInclude(typeof(PreSelections)), XmlInclude(typeof(PreSelection))]
    public class DataGroups
    {
        protected int m_active;
        protected ArrayList m_list;

        protected void default_initialization()
        {
            this.m_list = new ArrayList();
            this.m_active = 0;
        }

        /// <summary>
        /// Ids with no matching group are skipped, and each classification id is added once, in
        /// first-seen order. For example, group 1 with [10, 20] and group 2 with [20, 30], asked
        /// for [1, 2], give [10, 20, 30]. A null list or null ids give an empty list.
        /// </summary>
        public ArrayList GetClassifications(ArrayList dataGroupIds)
        {
            ArrayList list = new ArrayList();
            if ((this.m_list != null) && (dataGroupIds != null))
            {
                DataGroup datagroup;
                // dataGroupIds must hold boxed ints; any other element throws
                // InvalidCastException.
                foreach (int num in dataGroupIds)
                {
                    datagroup = this.GetDatagroup(num);
                    if ((datagroup != null) && (datagroup.classifications != null))
                    {
                        foreach (int num2 in datagroup.classifications)
                        {
                            if (!list.Contains(num2))
                            {
                                list.Add(num2);
                            }
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Linear scan that returns the first group with this id, or null.
        /// </summary>
        public DataGroup GetDatagroup(int dgid)
        {
            DataGroup datagroup = null;
            if (this.m_list != null)
            {
                foreach (DataGroup datagroup2 in this.m_list)
                {
                    if (datagroup2.id == dgid)
                    {
                        return datagroup2;
                    }
                }
            }
            return datagroup;
        }

        public DataGroups()
        {
            this.default_initialization();
        }

        public int active
        {
            get
            {
                return this.m_active;
            }
            set
            {
                this.m_active = value;
            }
        }

        public ArrayList list
        {
            get
            {
                return this.m_list;
            }
            set
            {
                this.m_list = value;
            }
        }
    }
}
