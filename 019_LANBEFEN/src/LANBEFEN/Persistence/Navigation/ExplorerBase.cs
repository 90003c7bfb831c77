using System;
using LANBEFEN.Application;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
    /// This class contains the shared functionality
    /// between result explorers and national accounts or related explorers.
	/// </summary>
    [Serializable()] public class ExplorerBase : Navigation
    {
        #region ENUMS
        public enum ExplorerType
        {
            Unspecified = 0,
            Normal = 1,
            Children = 2,
            Ancestors = 3,
            WholeTree = 4,
            Branch = 5,
            SearchConcept = 6
        }

        public enum GIRFilter
        {
            No = 1,
            Yes = 2
        }

        public enum SeriesTypeFilter
        {
            /// <summary>
            /// Unlike DataGroupType, these values start at 0.
            /// </summary>
            Historical = 0,
            Forecast = 1,
            Both = 2
        }
        #endregion


        public ExplorerBase() : base() { }
    }
}
