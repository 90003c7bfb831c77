/*
 * Serializable pair of a time series id and a rank. It orders by rank first and id second, so
 * sorting a list of them gives a stable order.
 */
using System;

namespace LANBEFEN.Persistence.Search
{

    [Serializable()] public class RankedTimeseriesId:IComparable
    {

        public UInt64 id;
        public int rank;

        public RankedTimeseriesId()
        {
            this.id = 0;
            this.rank = 0;
        }

        #region IComparable Members

        /// <summary>
        /// Compares rank ascending and uses id only on a tie. For example, rank 2 with id 9 sorts
        /// after rank 2 with id 5, and rank 1 with id 100 sorts before rank 3 with id 1. A null or
        /// any other type throws ArgumentException, because the is test fails.
        /// </summary>
        public int CompareTo(object obj)
        {
            int CompareTo_result = 0;
            if (obj is RankedTimeseriesId)
            {
                RankedTimeseriesId other = (RankedTimeseriesId)obj;
                if (this.rank.CompareTo(other.rank) == 0)
                {
                    CompareTo_result = id.CompareTo(other.id);
                }
                else
                {
                    CompareTo_result = this.rank.CompareTo(other.rank);
                }
            }
            else
            {
                throw new System.ArgumentException("object is not a RankedTimeseriesId");
            }
            return CompareTo_result;
        }

        #endregion       
    }//RankedTimeseriesId
}//LANBEFEN.Persistence.Search
