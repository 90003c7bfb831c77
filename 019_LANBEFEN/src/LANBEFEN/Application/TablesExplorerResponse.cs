/*
 * Returns a table, its table names and table tree to the caller, with ErrorMessage starting empty
 * rather than null.
 */
namespace LANBEFEN.Application
{
    using ZALVINOR.PressReleaseTables;
    using System;

    [Serializable]
    public class TablesExplorerResponse
    {
        public bool HasPPVSeries;
        public ZALVINOR.PressReleaseTables.Table table;
        public ZALVINOR.PressReleaseTables.TableName[] tableNames;
        public ZALVINOR.PressReleaseTables.TableTree tree;
        public string ErrorMessage = "";
    }
}
