/*
 * Carries the values read from a command line: the credentials plus the close and inactive flags.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class CommandLineParameters : ICommandLineParameters
    {
        public ICredentials Credentials { get; set; }
        public bool CloseApplication { get; set; }
        public bool RunApplicationAsInactive { get; set; }

        public CommandLineParameters()
        {
            Credentials = new Credentials();
        }

        /// <summary>
        /// A restart is needed for a null argument or when the login or password has changed; the
        /// two flags never count.
        /// </summary>
        public bool IsRestartRequired(ICommandLineParameters parameters)
        {
            return (parameters == null)
                || (Credentials.Login != parameters.Credentials.Login)
                || (Credentials.Password != parameters.Credentials.Password);
        }
    }
}
