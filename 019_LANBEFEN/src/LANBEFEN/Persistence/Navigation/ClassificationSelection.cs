/*
 * Records one user selection on the navigation form: a Classification plus an ArrayList of chosen
 * string values. Both constructors start with a null classification and an empty list. clear and
 * addSelection act on the list only while it is non-null, because the values setter can replace it
 * with null.
 */
using System;
using System.Xml.Serialization;
using System.Collections;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// A structure representing a user selection on the navigation form.
    /// </summary>
    [Serializable]
    [XmlInclude(typeof(ClassificationTree))]
    [XmlInclude(typeof(ClassificationList))]
    public class ClassificationSelection
    {
        private Classification m_classification;
        public Classification classification
        {
            get { return (m_classification); }
            set { m_classification = value; }
        }

        private ArrayList m_values;
        public ArrayList values
        {
            set { m_values = value; }
            get { return (m_values); }
        }

        private void default_initialization()
        {
            m_classification = null;
            m_values = new ArrayList();
        }

        public ClassificationSelection() { default_initialization(); }

        public ClassificationSelection(Classification c)
        {
            default_initialization();
            // Runs after default_initialization, so the supplied classification is not reset to
            // null.
            classification = c;
        }

        public void clear()
        {
            if (values != null)
                values.Clear();
        }

        public void addSelection(string sel)
        {
            if (values != null)
                values.Add(sel);
        }

    }
}
