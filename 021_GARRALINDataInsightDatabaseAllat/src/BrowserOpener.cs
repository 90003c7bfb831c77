using System;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>
    /// Starts or stops the companion browser program, passing the current login to it on the
    /// command line.
    /// </summary>
    public class BrowserOpener : IBrowserOpener
    {
        private readonly IProcessStarter _processStarter;

        public BrowserOpener(IProcessStarter processStarter)
        {
            _processStarter = processStarter;
        }

        public void OpenExeIfNecessary(ICredentials credentials, bool inactive)
        {
            var exePath = PathRetriever.GetExePath();
            // The working directory is switched to the program's folder before starting it, so
            // relative paths there resolve against that folder.
            Environment.CurrentDirectory = PathRetriever.GetExeDir();

            try
            {
                if (credentials != null && !credentials.AreEmpty)
                {
                    var inactiveArg = inactive ? "/inactive" : string.Empty;
                    // Login and password are quoted so values containing spaces or quotes reach the
                    // program as single arguments.
                    var args = string.Format(" {0} {1} {2} {3} {4}", inactiveArg, "-u", Quoted(credentials.Login), "-p", Quoted(credentials.Password));
                    _processStarter.Start(exePath, args);
                }
                else
                {
                    // With no credentials the program is told to close instead of being started
                    // without a login.
                    CloseExeIfNecessary();
                }
            }
            catch (Exception exception)
            {
                // Any start failure surfaces to the host as a COM error carrying the underlying
                // message.
                throw new COMException("Cannot open EViews Data Navigation.\r\n" + exception.Message);
            }
        }

        /// <summary>
        /// One argument in quotes by the Windows command-line rules: a quote inside gets a
        /// backslash, and the backslashes before it or at the end are doubled.
        /// </summary>
        private static string Quoted(string value)
        {
            value = Regex.Replace(value ?? string.Empty, @"(\\*)""", @"$1$1\""");
            return "\"" + Regex.Replace(value, @"(\\+)$", "$1$1") + "\"";
        }

        public void CloseExeIfNecessary()
        {
            var exePath = PathRetriever.GetExePath();
            _processStarter.Start(exePath, "/close");
        }
    }
}
