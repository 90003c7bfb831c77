/*
 * Loads all configuration through the file access layer and exposes the resulting sections. The
 * issues from one load or one save are gathered in a single list and reported together at the end.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ConfigProvider : IConfigProvider
    {
        private readonly IConfigFileAccess _configFileAccess;
        private readonly IConfigIssuesReporter _issuesReporter;

        public CommonConfigSection CommonConfig { get; private set; }
        public EnvironmentConfigSection EnvironmentConfig { get; private set; }
        public ProfileConfigSection ProfileConfig { get; private set; }

        public ConfigProvider(IConfigFileAccess configFileAccess, IConfigIssuesReporter issuesReporter)
        {
            _configFileAccess = configFileAccess;
            _issuesReporter = issuesReporter;
        }

        public void Load()
        {
            IList<IConfigIssue> issues = new List<IConfigIssue>();

            // The profile file is read first, and then the common file, which selects the
            // environment.
            ProfileConfig = _configFileAccess.ReadProfile(issues);
            CommonConfig = _configFileAccess.Read(issues);
            if (CommonConfig != null)
            {
                // The environment file is read only after the common file, because which file to
                // read depends on the environment chosen there.
                EnvironmentConfig = _configFileAccess.Read(CommonConfig.Environment, issues);
            }

            _issuesReporter.Report(issues);
        }

        public void SaveProfile()
        {
            IList<IConfigIssue> issues = new List<IConfigIssue>();

            // Only the profile is written by this class; the common and environment sections are
            // only ever loaded here.
            _configFileAccess.WriteProfile(ProfileConfig, issues);

            _issuesReporter.Report(issues);
        }
    }
}
