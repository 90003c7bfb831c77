/*
 * Contract for login credentials that can be checked, cleared and copied.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public interface ICredentials
    {
        string Login { get; set; }
        string Password { get; set; }
        bool AreEmpty { get; }

        void Clear();
        ICredentials Copy();
    }
}
