/*
 * Contract for launching a program with arguments and returning its Process.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IProcessStarter
    {
        Process Start(string filePath, string arguments);
    }
}
