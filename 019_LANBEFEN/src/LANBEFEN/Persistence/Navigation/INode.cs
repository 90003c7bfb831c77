using System;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Interface for a navigation node that can be selected and shown.
    /// </summary>
    public interface INode {
        string DS2KCode { get; set; }
        string ID { get; set; }
        Int32 MemDb_Id { get; set; }
        string Name { get; set; }
        /// <summary>
        /// Lowercase selected and visible are part of the contract; renaming them breaks every
        /// implementer.
        /// </summary>
        bool selected { get; set; }
        bool visible { get; set; }
    }
}
