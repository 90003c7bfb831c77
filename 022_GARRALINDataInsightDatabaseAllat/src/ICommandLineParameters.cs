/*
 * Parsed startup options: credentials, whether to close or start inactive, and a comparison
 * deciding whether a restart is needed.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface ICommandLineParameters
    {
        ICredentials Credentials { get; set; }
        bool CloseApplication { get; set; }
        bool RunApplicationAsInactive { get; set; }

        bool IsRestartRequired(ICommandLineParameters parameters);
    }
}
