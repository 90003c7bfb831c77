namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Exception to be thrown when an element in an element group
    /// cannot be found.
    /// </summary>
    public class ItemNotFoundException : LANBEFEN.Application.MagellanException
    {
        /// <summary>
        /// Default constructor. Creates an exception with no detailed message
        /// </summary>
        public ItemNotFoundException() { }

        /// <summary>
        /// Constructor of the exception that takes a message 
        /// as a parameter
        /// </summary>
        /// <param name="message">the message associated with the exception</param>
        public ItemNotFoundException(string message) : base(message) { }

        /// <summary>
        /// Constructor of the exception that takes both a description and an inner exception 
        /// as a parameter
        /// </summary>
        /// <param name="message">the message associated to the exception</param>
        /// <param name="innerEx">the inner exception that caused this problem</param>
        public ItemNotFoundException(string message, System.Exception innerEx) : base(message, innerEx) { }

        /// <summary>
        /// Constructor of the exception that takes a message and a criticality as a parameter
        /// </summary>
        /// <param name="message">the message associated to the exception</param>
        /// <param name="isCritical">whether or not it is a critical exception</param>
        public ItemNotFoundException(string message, bool isCritical) : base(message, isCritical) { }

        /// <summary>
        /// Constructor of the exception that allows to specify if the exception is considered
        /// critical
        /// </summary>
        /// <param name="message">the message associated with the exception</param>
        /// <param name="innerEx">the inner exception that caused this Exception</param>
        /// <param name="isCritical">whether or not it is a critical exception</param>
        public ItemNotFoundException(string message, System.Exception innerEx, bool isCritical) : base(message, innerEx, isCritical) { }
    }
}
