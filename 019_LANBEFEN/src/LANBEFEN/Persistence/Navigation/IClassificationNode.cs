using System;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Interface encapsulating the public members of classes implementing a hierarchy level. 
    /// Since .Net does not allow multiple inheritance, it is achieved through interfaces inheritance 
    /// instead.
    /// </summary>
    public interface IClassificationNode {
        string Name { get; set; }
        string ID { get; set; }
        string Description { get; set; }
        /// <summary>
        /// Order gives sibling position for display, apart from alphabetical order by Name.
        /// </summary>
        Int32 Order { get; set; }
        string DS2KCode { get; set; }
        /// <summary>
        /// MemDb_Id is a numeric key kept next to the string ID, and the two must refer to the same
        /// node.
        /// </summary>
        Int32 MemDb_Id { get; set; }
    }

    public interface IClassificationNodeForBuildClassification : IClassificationNode {
        /// <summary>
        /// The extra columns carry raw values used while a classification is built; their meaning
        /// depends on the builder.
        /// </summary>
        string add_col1 { get; set; }
        string add_col2 { get; set; }
        string add_col3 { get; set; }
    }

    public interface IClassificationSeriesNodeForBuildClassification : IClassificationNode {
        /// <summary>
        /// A series node holds its Timeseries directly so the built tree can reach the data.
        /// </summary>
        Timeseries.Timeseries series { get; set; }
    }
}
