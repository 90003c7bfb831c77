/*
 * Reads and writes the three kinds of config section: common, per server environment, and profile.
 * The environment overloads take the ServerEnvironment that selects which file is used. Every
 * method also receives an IList<IConfigIssue> for collecting problems met while reading or
 * writing.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IConfigFileAccess
    {
        CommonConfigSection Read(IList<IConfigIssue> configIssues);
        EnvironmentConfigSection Read(ServerEnvironment environment, IList<IConfigIssue> configIssues);
        void Write(CommonConfigSection configSection, IList<IConfigIssue> configIssues);
        void Write(EnvironmentConfigSection configSection, ServerEnvironment environment, IList<IConfigIssue> configIssues);
        ProfileConfigSection ReadProfile(IList<IConfigIssue> configIssues);
        void WriteProfile(ProfileConfigSection configSection, IList<IConfigIssue> configIssues);
    }
}
