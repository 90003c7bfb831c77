/*
 * Contract over database-manager operations: configuring preferences, reading attributes, opening
 * a database with open/create and read/write modes, and proposing a name through a ref id.
 */
using EViewsAllatia;
namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IDatabaseManagerFacade
    {
        bool ConfigurePreferences(string server, string username, string password, out string prefs);
        object GetAttributes(string clientInfo);
        IDatabase OpenDb(string databaseId, OpenCreateMode oc_mode, ReadWriteMode rw_mode, string server, string username, string password);
        bool ProposeName(ref string objectId, DbFormat destFormat, string destFreqInfo);
    }
}
