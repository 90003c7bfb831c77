/*
 * Result of loading series; holds the exception if the load failed.
 */
using System;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public class ImportToEViewsResult
    {
        public Exception Exception { get; set; }
    }
}
