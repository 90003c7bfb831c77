/*
 * Plain holder of a saved search's name, user-search flag and data group ID, which the constructor
 * resets to empty, false and zero.
 */
namespace LANBEFEN.BaseClasses.DIClient
{
    public class CategorySavedSearchID
    {
        #region Properties and defaults...

        #region Properties that are exposed by the CategorySavedSearchID class...

        public string Name;
        public bool UserSearch;
        public int DatagroupID;

        #endregion

        public CategorySavedSearchID()
        {
            this.Init();
        }

        private void Init()
        {
            // Empty rather than null, so Name is usable before assignment.
            this.Name = string.Empty;
            this.UserSearch = false;
            this.DatagroupID = 0;
        }

        #endregion
    }
}
