/*
 * Holds a named list of recession bars, each a start and end DateTime that default to
 * DateTime.MinValue. SavedRecessionBars keeps its name and search flag in a private
 * SavedRecessionBarsID and exposes them through pass-through properties.
 */
using System;
using System.Collections.Generic;

namespace LANBEFEN.BaseClasses.DIClient
{
    class SavedRecessionBarsID
    {
        public string Name;
        public bool UserSearch;
        public SavedRecessionBarsID()
        {
            Name = string.Empty;
            UserSearch = false;
        }
    }
    class RecessionBar
    {
        public DateTime startDate;
        public DateTime endDate;

        public RecessionBar()
        {
            startDate = DateTime.MinValue;
            endDate = DateTime.MinValue;
        }
    }
    class SavedRecessionBars
    {
        public List<RecessionBar> Bars;

        /// <summary>
        /// Assigned only in the constructor, so Name and UserSearch can use it without a null
        /// check.
        /// </summary>
        SavedRecessionBarsID ID;

        public string Name
        {
            get { return ID.Name; }
            set { ID.Name = value; }
        }

        public bool UserSearch
        {
            get { return ID.UserSearch; }
            set { ID.UserSearch = value; }
        }

        public SavedRecessionBars()
        {
            ID = new SavedRecessionBarsID();
            Bars = new List<RecessionBar>();
        }
    }
}
