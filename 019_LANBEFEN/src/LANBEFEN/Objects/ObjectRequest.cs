/*
 * Describes one operation to run over a list of ObjectItem objects, tagged with an optional
 * request id. A new request starts as Unspecified with a null id and an empty list, and addObject
 * appends to that list.
 */
namespace LANBEFEN.Objects
{
    using System.Collections;

    public class ObjectRequest
    {
        private ObjectRequest.Operation m_operation;
        private string m_requestId;
        private ArrayList m_objects;

        private void default_initialization()
        {
            this.m_operation = LANBEFEN.Objects.ObjectRequest.Operation.Unspecified;
            this.m_requestId = null;
            this.m_objects = new ArrayList();
        }

        public ObjectRequest()
        {
            this.default_initialization();
        }

        /// <summary>
        /// Goes through the objects property, so this throws NullReferenceException if objects has
        /// been set to null.
        /// </summary>
        public void addObject(ObjectItem objectItem)
        {
            this.objects.Add(objectItem);
        }

        public LANBEFEN.Objects.ObjectRequest.Operation operation
        {
            get
            {
                return this.m_operation;
            }
            set
            {
                this.m_operation = value;
            }
        }

        public ArrayList objects
        {
            get
            {
                return this.m_objects;
            }
            set
            {
                this.m_objects = value;
            }
        }

        public string requestId
        {
            get
            {
                return this.m_requestId;
            }
            set
            {
                this.m_requestId = value;
            }
        }

        /// <summary>
        /// The values are set explicitly, so reordering the members leaves their numbers unchanged;
        /// Unspecified is 0, which is also the value of an unset enum field.
        /// </summary>
        public enum Operation
        {
            Delete = 5,
            Exists = 3,
            Get = 2,
            GetNames = 4,
            Rename = 6,
            Store = 1,
            Unspecified = 0
        }
    }
}
