/*
 * Keeps Classification objects in an ArrayList and finds them by name or by ID. A name lookup
 * throws when nothing matches, but an ID lookup returns null, so callers handle a miss differently
 * for each. GetEnumerator lets foreach walk the class. If the list is set to null through the
 * classifications property, addClassification and GetEnumerator throw while count reports 0.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Xml.Serialization;

    [Serializable, XmlInclude(typeof(ClassificationTree)), XmlInclude(typeof(Classification)), XmlInclude(typeof(ClassificationList))]
    public class Classifications
    {
        private ArrayList m_classifications;

        public Classifications()
        {
            this.m_classifications = new ArrayList();
        }

        public void addClassification(Classification c)
        {
            if (this.classifications == null)
            {
                throw new ApplicationException("Classifications.addClassification - Array List is null");
            }
            this.classifications.Add(c);
        }

        public int count()
        {
            if (this.classifications == null)
            {
                return 0;
            }
            return this.classifications.Count;
        }

        /// <summary>
        /// The name comparison is case-sensitive, and a null name throws NullReferenceException
        /// once the list is non-empty.
        /// </summary>
        public Classification getClassification(string name)
        {
            Classification current = null;
            if (this.count() > 0)
            {
                // flag stays true until a match is found; the match ends the loop with current on
                // the matching element.
                bool flag = true;
                System.Collections.IEnumerator enumerator = null;
                try
                {
                    enumerator = this.GetEnumerator();
                }
                catch (ApplicationException exception)
                {
                    throw new ApplicationException("Classifications.getClassification", exception);
                }
                while (flag && enumerator.MoveNext())
                {
                    current = (Classification)enumerator.Current;
                    if (name.Equals(current.name))
                    {
                        flag = false;
                    }
                }
                // When nothing matched, current still holds the last element visited, so it is
                // cleared here and the check below throws.
                if (flag)
                {
                    current = null;
                }
            }
            if (current == null)
            {
                throw new ApplicationException("Classifications.getClassification - unable to find: " + name);
            }
            return current;
        }

        public Classification getClassificationByID(ulong id)
        {
            Classification current = null;
            try
            {
                // Each element is cast to Classification, so any other object in the list throws
                // InvalidCastException; the first element with the given ID wins.
                foreach (Classification current2 in this)
                {
                    if (current2.ID == id)
                    {
                        current = current2;
                        break;
                    }
                }
            }
            catch (ApplicationException exception)
            {
                throw new ApplicationException("Classifications.getClassificationByID", exception);
            }
            return current;
        }

        /// <summary>
        /// Exposing a public GetEnumerator is enough for foreach over this class; when the list is
        /// null it throws ApplicationException instead of yielding an empty sequence.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            if (this.classifications == null)
            {
                throw new ApplicationException("Classifications.GetEnumerator - ArrayList is null");
            }
            return this.classifications.GetEnumerator();
        }

        public ArrayList classifications
        {
            get
            {
                return this.m_classifications;
            }
            set
            {
                this.m_classifications = value;
            }
        }
    }
}
