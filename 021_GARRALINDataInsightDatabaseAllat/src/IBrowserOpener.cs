/*
 * Contract for starting an external executable with credentials when needed, and closing it again.
 */
using EViewsAllatia;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IBrowserOpener
    {
        void OpenExeIfNecessary(ICredentials credentials, bool inactive);
        void CloseExeIfNecessary();
    }
}
