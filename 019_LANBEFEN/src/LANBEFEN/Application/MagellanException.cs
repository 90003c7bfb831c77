/*
 * Defines an application exception that carries a critical flag along with its message and
 * optional inner exception, so that handlers can tell critical failures from ordinary ones.
 */
using System;

namespace LANBEFEN.Application
{
    //Exception root for all program written for Magellan

    public class MagellanException : ApplicationException
    {
        /// <summary>
        /// critical stays false unless the caller uses one of the overloads that take isCritical or
        /// sets the property afterwards.
        /// </summary>
        private bool m_critical;

        private void default_initialization()
        {
            m_critical = false;
        }


        public MagellanException() { default_initialization(); }
        public MagellanException(string message) : base(message) { default_initialization(); }
        public MagellanException(string message, Exception innerEx) : base(message, innerEx) { default_initialization(); }
        public MagellanException(string message, bool isCritical) : base(message) 
        {
            default_initialization();
            critical = isCritical;
        }

        public MagellanException(string message,  Exception innerEx, bool isCritical)
            : base(message, innerEx)
        {
            default_initialization();
            critical = isCritical;
        }

        public bool critical { get { return m_critical; } set { m_critical = value; } }
    }
}
