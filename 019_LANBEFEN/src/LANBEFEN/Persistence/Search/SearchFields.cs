using System;
using System.Collections;

namespace LANBEFEN.Persistence.Search
{

    /// <summary>
    /// A set of field numbers kept as boxed Int32 values in insertion order, without duplicates.
    /// </summary>
    [Serializable()] public class SearchFields
    {
        #region PRIVATE DATA

        ArrayList m_fields;

        // Init fields to default values
        void default_initialization()
        {
            m_fields = new ArrayList();
        }

        #endregion

        #region PUBLIC METHODS
        public SearchFields() 
        { 
            default_initialization(); 
        }

        #endregion

        #region PROPERTIES

        /// <summary>
        /// Gets or sets the fields in this instance.
        /// </summary>
        /// <value>A collection of integers.</value>
        public ArrayList fields { get { return m_fields; } set { m_fields = value; } }

        /// <summary>
        /// Adds the field to the collection of fields.
        /// </summary>
        /// <param name="fieldNumber">Database number for the field to add.</param>
        public void addField(Int32 fieldNumber) 
        {
            // Duplicates are ignored, so adding the same number twice leaves one entry.
            if (hasField(fieldNumber)) return;
            fields.Add(fieldNumber);
        }
        #endregion

        #region METHODS
        /// <summary>
        /// Clears this collection of fields.
        /// </summary>
        public void clear() { fields.Clear(); }
        /// <summary>
        /// Gets the number of fields.
        /// </summary>
        /// <returns>Integer.</returns>
        public int count()
        {
            // Guards against fields being set to null through the setter, so a null list counts as
            // empty.
            if (fields == null) return 0;
            return fields.Count;
        }
        /// <summary>
        /// Determines if a given field number exists in this instance.
        /// </summary>
        /// <param name="fieldNumber">Database number of the field to check.</param>
        /// <returns>true if the field exists; false otherwise.</returns>
        public bool hasField(int fieldNumber)
        {
            bool foundIt = false;
            int count = this.count();
            if (count > 0)
            {
                bool doOnce = false;
                int index = 0;
                while (!doOnce)
                {
                    // Unboxing throws InvalidCastException if a non-Int32 value was put into the
                    // list.
                    Int32 f = (Int32)fields[index];
                    if (f == fieldNumber) 
                    {
                        foundIt = true;
                        doOnce = true;
                    }
                    else 
                    {
                        index++;
                        // Ends the scan after the last index, so the loop never reads past count.
                        if (index >= count) doOnce = true;
                    }
                }
            }
            return foundIt;
        }
        #endregion
    }//SearchFields
}//LANBEFEN.Persistence.Search
