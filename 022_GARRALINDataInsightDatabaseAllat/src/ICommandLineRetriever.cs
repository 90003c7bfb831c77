/*
 * Abstraction for fetching the raw command line of a process.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface ICommandLineRetriever
    {
        string GetCommandLine(Process process);
    }
}
