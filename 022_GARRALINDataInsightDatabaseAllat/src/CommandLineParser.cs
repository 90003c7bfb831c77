using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    /// <summary>
    /// Reads the switches of the current process once at construction; other processes can be read
    /// on demand through ReadParameters.
    /// </summary>
    public class CommandLineParser : ICommandLineParser
    {
        private readonly ICommandLineRetriever _retriever;

        public ICommandLineParameters CurrentParameters { get; private set; }

        public CommandLineParser(ICommandLineRetriever retriever)
        {
            _retriever = retriever;
            CurrentParameters = ReadParameters(Process.GetCurrentProcess());
        }

        /// <summary>
        /// Returns null only for a null process; a null command line yields parameters with empty
        /// credentials and both mode switches off.
        /// </summary>
        public ICommandLineParameters ReadParameters(Process process)
        {
            if (process == null)
            {
                return null;
            }

            var result = new CommandLineParameters();
            var commandLine = _retriever.GetCommandLine(process);

            if (commandLine != null)
            {
                var commandLineParams = GetCommandLineParameters(commandLine.Trim());
                result.Credentials.Login = GetSwitchValue(commandLineParams, CommandLineSwitches.User);
                result.Credentials.Password = GetSwitchValue(commandLineParams, CommandLineSwitches.Password);
                result.RunApplicationAsInactive = FindSwitch(commandLineParams, CommandLineSwitches.Inactive) >= 0;
                result.CloseApplication = FindSwitch(commandLineParams, CommandLineSwitches.Close) >= 0;
            }

            return result;
        }

        /// <summary>
        /// Takes the token after the last occurrence of the switch, unquoted by the Windows
        /// command-line rules (quotes drop, a backslash before a quote escapes it), so "-u a -u b"
        /// gives "b".
        /// </summary>
        private string GetSwitchValue(List<string> commandLineParams, string commandSwitch)
        {
            var index = FindSwitch(commandLineParams, commandSwitch);

            // A switch that is the last token has no value and yields an empty string.
            if (index >= 0 && index < commandLineParams.Count-1)
            {
                return Regex.Replace(commandLineParams[index + 1], @"(\\*)""",
                    m => new string('\\', m.Groups[1].Length / 2) + (m.Groups[1].Length % 2 == 1 ? "\"" : ""));
            }

            return "";
        }

        /// <summary>
        /// Matching is exact and case-sensitive, so "/Close" does not count as "/close".
        /// </summary>
        private int FindSwitch(List<string> commandLineParams, string commandSwitch)
        {
            return commandLineParams.LastIndexOf(commandSwitch);
        }

        /// <summary>
        /// Drops the executable name, which may be quoted and contain spaces, and splits the rest
        /// on the spaces outside quotes.
        /// </summary>
        private static List<string> GetCommandLineParameters(string commandLine)
        {
            // For "\"C:\\My App\\a.exe\" -u bob" the end index is the closing quote; for "a.exe -u
            // bob" it is the first space.
            var appFileNameEndIndex = commandLine.StartsWith("\"")
                ? commandLine.IndexOf('"', 1)
                : commandLine.IndexOf(' ');

            // A command line with no space or no closing quote has no parameters, so the list is
            // empty.
            var parametersText = appFileNameEndIndex >= 0 ? commandLine.Substring(appFileNameEndIndex + 1) : string.Empty;
            // A quoted value stays one token with its spaces and escaped quotes; its quotes are
            // removed when it is taken as a switch value.
            return Regex.Matches(parametersText, @"(?:\\[\\""]|[^ ""]|""(?:\\[\\""]|[^""])*""?)+").Cast<Match>().Select(m => m.Value).ToList();
        }
    }
}
