/*
 * Builds default per-environment configs and converts between the file form and the typed section.
 * ToSection fills any blank application name or service URL from the default environment's config
 * and adds a Warning for each, while FromSection copies the four fields back unchanged.
 */
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class EnvironmentConfigBuilder : IEnvironmentConfigBuilder
    {
        private readonly IEnvironmentHelper _environmentHelper;

        public EnvironmentConfigBuilder(IEnvironmentHelper environmentHelper)
        {
            _environmentHelper = environmentHelper;
        }

        /// <summary>
        /// Defaults are a fixed application name, no billing code, and a pair of https service URLs
        /// chosen by environment; any other enum value throws ArgumentOutOfRangeException.
        /// </summary>
        public EnvironmentConfig Create(ServerEnvironment environment)
        {
            var result = new EnvironmentConfig
            {
                ApplicationName = "EViews",
                BillingCode = null
            };

            switch (environment)
            {
                case ServerEnvironment.DEV:
                    result.MagellanProxyServiceUrl = @"https://devmag.example/service.asmx";
                    result.MagellanApiServiceUrl = @"https://devmagapi.example/service.asmx";
                    break;
                case ServerEnvironment.QA:
                    result.MagellanProxyServiceUrl = @"https://uatmag.example/service.asmx";
                    result.MagellanApiServiceUrl = @"https://uatmagapi.example/service.asmx";
                    break;
                case ServerEnvironment.PROD:
                    result.MagellanProxyServiceUrl = @"https://mag.example/service.asmx";
                    result.MagellanApiServiceUrl = @"https://magapi.example/service.asmx";
                    break;
                default:
                    throw new System.ArgumentOutOfRangeException("environment");
            }

            return result;
        }

        public EnvironmentConfigSection ToSection(EnvironmentConfig config, IList<IConfigIssue> configIssues)
        {
            // Fallback values come from the default environment, not from the environment the file
            // belongs to. With EnvironmentHelper, a blank URL in a DEV or QA file is therefore
            // filled with the PROD URL.
            var defaultConfig = Create(_environmentHelper.DefaultEnvironment);

            // The billing code is copied even when it is blank or null; it is the one field with
            // no default and no issue.
            var result = new EnvironmentConfigSection
            {
                BillingCode = config.BillingCode
            };

            if (config.ApplicationName.IsNotBlank())
            {
                result.ApplicationName = config.ApplicationName;
            }
            else
            {
                result.ApplicationName = defaultConfig.ApplicationName;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                    "ApplicationName parameter is not provided so default value will be used"));
            }

            if (config.MagellanProxyServiceUrl.IsNotBlank())
            {
                result.MagellanProxyServiceUrl = config.MagellanProxyServiceUrl;
            }
            else
            {
                result.MagellanProxyServiceUrl = defaultConfig.MagellanProxyServiceUrl;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                    "MagellanProxyServiceUrl parameter is not provided so default value will be used"));
            }

            if (config.MagellanApiServiceUrl.IsNotBlank())
            {
                result.MagellanApiServiceUrl = config.MagellanApiServiceUrl;
            }
            else
            {
                result.MagellanApiServiceUrl = defaultConfig.MagellanApiServiceUrl;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                    "MagellanApiServiceUrl parameter is not provided so default value will be used"));
            }

            return result;
        }

        /// <summary>
        /// No checks are made: whatever the section holds is written, including nulls, which
        /// XmlSerializer leaves out of the file.
        /// </summary>
        public EnvironmentConfig FromSection(EnvironmentConfigSection configSection)
        {
            return new EnvironmentConfig
            {
                ApplicationName = configSection.ApplicationName,
                BillingCode = configSection.BillingCode,
                MagellanApiServiceUrl = configSection.MagellanApiServiceUrl,
                MagellanProxyServiceUrl = configSection.MagellanProxyServiceUrl
            };
        }

        /// <summary>
        /// Because this is virtual, a subclass can replace the issue objects created in ToSection.
        /// </summary>
        protected virtual IConfigIssue CreateIssue(ConfigIssueRank rank, string message)
        {
            return new ConfigIssue(rank, message);
        }
    }
}
