/*
 * Maps server environments to config codes and back, and names a default environment.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IEnvironmentHelper
    {
        string GetConfigCode(ServerEnvironment environment);
        /// <summary>
        /// Nullable result, so a code that matches no environment can be reported as null.
        /// </summary>
        ServerEnvironment? GetEnvironment(string configCode);
        ServerEnvironment DefaultEnvironment { get; }
    }
}
