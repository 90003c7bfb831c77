/*
 * Builds default per-environment config and converts between EnvironmentConfig and its section
 * form, collecting issues when converting.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IEnvironmentConfigBuilder
    {
        EnvironmentConfig Create(ServerEnvironment environment);
        EnvironmentConfigSection ToSection(EnvironmentConfig config, IList<IConfigIssue> configIssues);
        EnvironmentConfig FromSection(EnvironmentConfigSection configSection);
    }
}
