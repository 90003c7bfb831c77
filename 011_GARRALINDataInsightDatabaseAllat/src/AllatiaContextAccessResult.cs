/*
 * Shared base for the get and set context results: an error message and the exception that caused
 * it.
 */
using System;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public abstract class AllatiaContextAccessResult
    {
        public String ErrorMessage { get; set; }

        public Exception Exception { get; set; }
    }
}
