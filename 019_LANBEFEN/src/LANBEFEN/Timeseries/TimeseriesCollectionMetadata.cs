/*
 * Serializable side data for a time series collection: an array of missing numbers, a mnemonic
 * resolution flag and a list of text messages. The message list is created on the first AddMessage
 * and dropped by ClearMessages.
 */
using System;
using System.Collections;

namespace LANBEFEN.Timeseries
{

    [Serializable()] public class TimeseriesCollectionMetadata
    {
        #region PRIVATE DATA


        int[] m_MissingNumbers = null;
        bool m_ResolveMnemonics = false;
        ArrayList m_Messages = null;

        /// <summary>
        /// Repeats the field initializers, so both places hold the same defaults.
        /// </summary>
        void default_initialization()
        {
            m_MissingNumbers = null;
            m_ResolveMnemonics = false;
            m_Messages = null;
        }
        #endregion

        #region public properties

        public int[] MissingNumbers { get { return m_MissingNumbers; } set { m_MissingNumbers = value; } }
        public bool ResolveMnemonics { get { return m_ResolveMnemonics; } set { m_ResolveMnemonics = value; } }
        /// <summary>
        /// Read-only, and null until the first AddMessage or after ClearMessages, so readers must
        /// allow for null.
        /// </summary>
        public ArrayList Messages { get { return m_Messages; } }
        #endregion

        #region PUBLIC METHODS
        public TimeseriesCollectionMetadata()
        {
            default_initialization();
        }

        /// <summary>
        /// Drops the list reference instead of emptying it. A list obtained earlier from Messages
        /// keeps its old contents.
        /// </summary>
        public void ClearMessages()
        {
            m_Messages = null;
        }//clearMessages

        public void AddMessage(string msg)
        {
            if (m_Messages == null) { m_Messages = new ArrayList(); }
            m_Messages.Add(msg);
        }//addMessage

        #endregion
    }//TimeseriesCollectionMetadata
}
