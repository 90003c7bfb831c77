/*
 * Carries the outcome of an object query: a message, the returned objects in an untyped list, the
 * operation copied from the request, and a failed flag with its reason. The constructor puts every
 * field in a defined empty state. Each property reads or replaces its field directly with no
 * checks, so callers must set failed and failure together themselves.
 */
using System.Collections;

namespace LANBEFEN.Objects
{
    /// <summary>Results from the object query</summary>
    public class ObjectResult
    {
        private string m_message;
        private ArrayList m_items;
        private ObjectRequest.Operation m_operation;
        private bool m_failed;
        private string m_failure;

        /// <summary>
        /// Gives a fresh result empty strings rather than null, an empty list that callers can add
        /// to at once, the Unspecified operation and failed set to false. A result that nobody
        /// fills in therefore reads as a success with nothing returned.
        /// </summary>
        private void default_initialization()
        {
            m_message = "";
            m_items = new ArrayList();
            m_operation = ObjectRequest.Operation.Unspecified;
            m_failed = false;
            m_failure = "";
        }

        public ObjectResult()
        {
            default_initialization();
        }

        /// <summary>Message regarding success (error text if failed)</summary>
        public string message
        {
            get
            {
                return m_message;
            }
            set
            {
                m_message = value;
            }
        }

        /// <summary>Returned objects</summary>
        public ArrayList items
        {
            get
            {
                return m_items;
            }
            set
            {
                m_items = value;
            }
        }

        /// <summary>The operation in the corresponding request</summary>
        public ObjectRequest.Operation operation
        {
            get
            {
                return m_operation;
            }
            set
            {
                m_operation = value;
            }
        }

        /// <summary>A flag that is true if the operation failed</summary>
        public bool failed
        {
            get
            {
                return m_failed;
            }
            set
            {
                m_failed = value;
            }
        }

        /// <summary>The reason for the failure if it occurred</summary>
        public string failure
        {
            get
            {
                return m_failure;
            }
            set
            {
                m_failure = value;
            }
        }
    }
}
