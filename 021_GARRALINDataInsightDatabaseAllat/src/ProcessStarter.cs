/*
 * Starts a program with one argument string through Process.Start and returns the Process that
 * call gives back.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class ProcessStarter : IProcessStarter
    {
        public Process Start(string filePath, string arguments)
        {
            return Process.Start(filePath, arguments);
        }
    }
}
