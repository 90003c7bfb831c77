/*
 * Turns a process's command line into parameters and exposes the current parameter set.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface ICommandLineParser
    {
        ICommandLineParameters CurrentParameters { get; }

        ICommandLineParameters ReadParameters(Process process);
    }
}
