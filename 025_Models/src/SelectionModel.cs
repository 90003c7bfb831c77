using System.Collections.Generic;
using Models.Classification;

namespace Models
{
    /// <summary>
    /// Pairs one classification with node IDs. These are the selected nodes when collected and the
    /// visible nodes when applied.
    /// </summary>
    public class SelectionModel
    {
        public ClassificationName ClassificationId { get; set; }
        public List<string> NodeIds { get; set; }
    }
}
