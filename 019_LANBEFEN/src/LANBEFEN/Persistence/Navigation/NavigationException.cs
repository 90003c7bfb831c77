/*
 * Defines the exception for navigation tables; each constructor adds nothing and forwards its
 * arguments unchanged to the matching MagellanException constructor, so all behaviour comes from
 * that base class.
 */
using System;
using LANBEFEN.Application;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// NavigationException
    /// Implementación de una excepción para las tablas de navegación.
    /// </summary>
    [Serializable]
    public class NavigationException : MagellanException
    {
        #region Constructores
        public NavigationException() : base()
        {
        }

        public NavigationException(string message) : base(message)
        {
        }

        public NavigationException(string message, Exception innerEx) : base(message, innerEx)
        {
        }

        /// <summary>
        /// The isCritical flag is passed to the base as given, and its meaning is defined there.
        /// </summary>
        public NavigationException(string message, bool isCritical) : base(message, isCritical)
        {
        }

        public NavigationException(string message, Exception innerEx, bool isCritical) : base(message, innerEx, isCritical)
        {
        }

        #endregion
    }
}
