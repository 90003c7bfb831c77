/*
 * Checks that a name belongs to a property of the given object as seen through TypeDescriptor;
 * because of Conditional("DEBUG"), calls are dropped from builds without DEBUG.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq.Expressions;

namespace Models.Helper
{
    public static class PropertyVerifier
    {
        public static bool ThrowOnInvalidPropertyName { get; set; }

        /// <summary>
        /// Validate existance of property name
        /// </summary>
        [Conditional("DEBUG")]
        [DebuggerStepThrough]
        public static void VerifyPropertyName(object o, string propertyName)
        {
            // A null object or a blank name throws regardless of ThrowOnInvalidPropertyName.
            if (o == null)
                throw new ArgumentNullException("o");

            if (String.IsNullOrWhiteSpace(propertyName))
                throw new ArgumentNullException("propertyName");

            // An unknown name throws only when ThrowOnInvalidPropertyName is true, which is false
            // by default; otherwise the call returns quietly.
            if (TypeDescriptor.GetProperties(o)[propertyName] == null)
            {
                string msg = "Invalid property name: " + propertyName;

                if (ThrowOnInvalidPropertyName)
                    throw new Exception(msg);
            }
        }

    }

}
