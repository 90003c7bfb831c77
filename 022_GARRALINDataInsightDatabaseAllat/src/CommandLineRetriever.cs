/*
 * Reads the full command line of a given process by querying WMI's Win32_Process class by its
 * process id. The first matching row's CommandLine is returned; if the query yields no rows the
 * method returns null.
 */
using System.Diagnostics;
using System.Linq;
using System.Management;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class CommandLineRetriever : ICommandLineRetriever
    {
     
        public  string GetCommandLine(Process process)
        {
           
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(string.Format("select CommandLine, ExecutablePath, Name from Win32_Process where ProcessId='{0}'", process.Id)))
            {
                using (ManagementObjectCollection objects = searcher.Get()) 
                {
                    foreach (ManagementObject queryObj in objects)
                    {
                        // Returning inside the loop takes only the first row; the enclosing using
                        // blocks still dispose the collection and the searcher.
                        return (string)queryObj["CommandLine"];
                    }
                }
            }

            return null;
        }
    }
}
