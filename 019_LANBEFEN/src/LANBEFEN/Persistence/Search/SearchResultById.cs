using System;
using System.Collections.Generic;

namespace LANBEFEN.Persistence.Search
{
    /// <summary>
    /// Return type of TSBankAccess.SearchById(). Not includes the ability to send back
    /// the actual time series to reduce the amount of data.
    /// </summary>
     [Serializable]
    public class SearchResultById
    {
        /// <summary>
        /// Matching count can exceed the list size when incomplete is true, since the list is
        /// capped at the maximum results.
        /// </summary>
        private int _mCount;
        private string _mMessage;
        private bool _mIncomplete;
        /// <summary>
        /// The setter accepts any list, including null, so callers should not assume it is
        /// non-null.
        /// </summary>
        private List<ulong> _mList;

        #region Constructors
        /// <summary>
        /// Shared by constructors so the list is never null after construction; message stays null
        /// until set.
        /// </summary>
        private void default_initialization()
        {
            _mCount = 0;
            _mMessage = null;
            _mIncomplete = false;
            _mList = new List<ulong>();
        }

        public SearchResultById()
        {
            default_initialization();
        }
        #endregion Constructors

        #region Properties
        /// <summary>
        /// Gets/sets the number of time series that match the query.
        /// </summary>
        public int count
        {
            get
            {
                return _mCount;
            }
            set
            {
                _mCount = value;
            }
        }

        /// <summary>
        /// Gets/sets a message associated with the query that was executed. Can be empty.
        /// </summary>
        public string message
        {
            get
            {
                return _mMessage;
            }
            set
            {
                _mMessage = value;
            }
        }

        /// <summary>
        /// Indicates whether or not there are more time series that match the query than the
        /// specified maximum number of results to return.
        /// </summary>
        public bool incomplete
        {
            get
            {
                return _mIncomplete;
            }
            set
            {
                _mIncomplete = value;
            }
        }

        /// <summary>
        /// Internal IDs. To be used with old functions
        /// </summary>
        public List<ulong> list
        {
            get
            {
                return _mList;
            }
            set
            {
                _mList = value;
            }
        }
        #endregion Properties
    }
}
