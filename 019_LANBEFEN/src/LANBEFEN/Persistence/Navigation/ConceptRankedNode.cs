/*
 * Pairs a node string with an integer rank. CompareTo orders by rank alone, ascending, so a sort
 * puts the lowest rank first; comparing against null or any other type throws ArgumentException.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;

    [Serializable]
    public class ConceptRankedNode : IComparable
    {
        public string node;
        public int rank;

        public ConceptRankedNode()
        {
            this.node = null;
            this.rank = 0;
        }

        public int CompareTo(object obj)
        {
            if (!(obj is ConceptRankedNode))
            {
                throw new ArgumentException("object is not a ConceptRankedNode");
            }
            ConceptRankedNode node = (ConceptRankedNode) obj;
            return this.rank.CompareTo(node.rank);
        }
    }
}
