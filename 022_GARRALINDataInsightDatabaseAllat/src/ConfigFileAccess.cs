/*
 * Reads and writes three config files (common, per-environment and profile), converting between
 * serialized objects and typed sections through the builders. Each read takes the same path: find
 * the file, deserialize it, and if that throws or yields nothing, build defaults and try to write
 * them so the file exists next time. File errors do not escape these methods; they become Warning
 * issues in the caller's list, and defaults are still returned. The environment read also rewrites
 * any http service URL to https and saves the file again.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ConfigFileAccess : IConfigFileAccess
    {
        private readonly IConfigSerializer<CommonConfig> _commonConfigSerializer;
        private readonly IConfigSerializer<EnvironmentConfig> _environmentConfigSerializer;
        private readonly IConfigSerializer<ProfileConfig> _profileConfigSerializer;
        private readonly ICommonConfigBuilder _commonConfigBuilder;
        private readonly IEnvironmentConfigBuilder _environmentConfigBuilder;
        private readonly IProfileConfigBuilder _profileConfigBuilder;
        private readonly IEnvironmentHelper _environmentHelper;

        public ConfigFileAccess(
            IConfigSerializer<CommonConfig> commonConfigSerializer,
            IConfigSerializer<EnvironmentConfig> environmentConfigSerializer,
            IConfigSerializer<ProfileConfig> profileConfigSerializer,
            ICommonConfigBuilder commonConfigBuilder,
            IEnvironmentConfigBuilder environmentConfigBuilder,
            IProfileConfigBuilder profileConfigBuilder,
            IEnvironmentHelper environmentHelper)
        {
            _commonConfigSerializer = commonConfigSerializer;
            _environmentConfigSerializer = environmentConfigSerializer;
            _profileConfigSerializer = profileConfigSerializer;
            _commonConfigBuilder = commonConfigBuilder;
            _environmentConfigBuilder = environmentConfigBuilder;
            _profileConfigBuilder = profileConfigBuilder;
            _environmentHelper = environmentHelper;
        }

        /// <summary>
        /// Problems are added to configIssues in order: read errors first, then write errors, then
        /// the builder's validation issues.
        /// </summary>
        public CommonConfigSection Read(IList<IConfigIssue> configIssues)
        {
            CommonConfig common = null;
            string path = null;
            try
            {
                path = PathRetriever.GetCommonConfigFilePath();
                common = _commonConfigSerializer.Read(path);
            }
            catch (System.Exception ex)
            {
                var message = string.Format("Problem occurred while reading common configuration so default values will be used. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
            // Null here covers both a read that threw and a file that does not exist, since the
            // serializer returns default(T) for a missing file.
            if (common == null)
            {
                common = _commonConfigBuilder.Create();
                try
                {
                    // Writing the defaults creates the file for the next run; if the write fails,
                    // only a Warning is added and the defaults are still used.
                    _commonConfigSerializer.Write(path, common);
                }
                catch(System.Exception ex)
                {
                    var message = string.Format("Problem occurred while writing common configuration. {0}", ex.Message);
                    configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
                }
            }
            return _commonConfigBuilder.ToSection(common, configIssues);
        }

        /// <summary>
        /// Follows the same read-or-default path as the common read, for the file that belongs to
        /// the given environment. The file path is built from the environment's config code, which
        /// EnvironmentHelper returns as null for PROD.
        /// </summary>
        public EnvironmentConfigSection Read(ServerEnvironment environment, IList<IConfigIssue> configIssues)
        {
            EnvironmentConfig environ = null;
            string path = null;
            try
            {
                path = PathRetriever.GetEnvironmentConfigFilePath(_environmentHelper.GetConfigCode(environment));
                environ = _environmentConfigSerializer.Read(path);
            }
            catch(System.Exception ex)
            {
                var message = string.Format("Problem occurred while reading environment configuration so default values will be used. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
            if (environ == null)
            {
                // Create throws ArgumentOutOfRangeException for an environment other than DEV, QA
                // or PROD, and that exception is not caught here.
                environ = _environmentConfigBuilder.Create(environment);
                try
                {
                    _environmentConfigSerializer.Write(path, environ);
                }
                catch (System.Exception ex)
                {
                    var message = string.Format("Problem occurred while writing environment configuration. {0}", ex.Message);
                    configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
                }
            }
            else if (UpgradeToHttps(environ))
            {
                // Saving the upgraded URLs is best effort: a failed write is ignored without
                // adding an issue, and the upgraded values are still used for this run.
                try
                {
                    _environmentConfigSerializer.Write(path, environ);
                }
                catch (System.Exception) { }
            }
            return _environmentConfigBuilder.ToSection(environ, configIssues);
        }

        private static bool UpgradeToHttps(EnvironmentConfig config)
        {
            var upgraded = false;
            if (IsHttpUrl(config.MagellanProxyServiceUrl))
            {
                config.MagellanProxyServiceUrl = ToHttps(config.MagellanProxyServiceUrl);
                upgraded = true;
            }
            if (IsHttpUrl(config.MagellanApiServiceUrl))
            {
                config.MagellanApiServiceUrl = ToHttps(config.MagellanApiServiceUrl);
                upgraded = true;
            }
            return upgraded;
        }

        /// <summary>
        /// Null is never treated as an http URL. The check trims and ignores case, which matches
        /// the way ToHttps trims and then cuts off the prefix by length.
        /// </summary>
        private static bool IsHttpUrl(string url)
        {
            return (url != null) && url.Trim().StartsWith(@"http://", System.StringComparison.OrdinalIgnoreCase);
        }

        private static string ToHttps(string url)
        {
            return @"https://" + url.Trim().Substring(@"http://".Length);
        }

        /// <summary>
        /// A null section writes nothing and reports nothing; any exception from the path lookup,
        /// the conversion or the write becomes a Warning.
        /// </summary>
        public void Write(CommonConfigSection configSection, IList<IConfigIssue> configIssues)
        {
            try
            {
                var path = PathRetriever.GetCommonConfigFilePath();
                if (configSection != null)
                {
                    _commonConfigSerializer.Write(path, _commonConfigBuilder.FromSection(configSection));
                }
            }
            catch (System.Exception ex)
            {
                var message = string.Format("Problem occurred while writing common configuration. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
        }

        /// <summary>
        /// Writes the file for the given environment. As with the common write, a null section
        /// means no write, and any exception becomes a Warning instead of propagating.
        /// </summary>
        public void Write(EnvironmentConfigSection configSection, ServerEnvironment environment, IList<IConfigIssue> configIssues)
        {
            try
            {
                var path = PathRetriever.GetEnvironmentConfigFilePath(_environmentHelper.GetConfigCode(environment));
                if (configSection != null)
                {
                    _environmentConfigSerializer.Write(path, _environmentConfigBuilder.FromSection(configSection));
                }
            }
            catch (System.Exception ex)
            {
                var message = string.Format("Problem occurred while writing environment configuration. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
        }

        /// <summary>
        /// Follows the same read-or-default-then-write path for the profile file, but without the
        /// URL upgrade that the environment read does.
        /// </summary>
        public ProfileConfigSection ReadProfile(IList<IConfigIssue> configIssues)
        {
            ProfileConfig profile = null;
            string path = null;
            try
            {
                path = PathRetriever.GetProfileConfigFilePath();
                profile = _profileConfigSerializer.Read(path);
            }
            catch (System.Exception ex)
            {
                var message = string.Format("Problem occurred while reading profile configuration so default values will be used. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
            if (profile == null)
            {
                profile = _profileConfigBuilder.Create();
                try
                {
                    _profileConfigSerializer.Write(path, profile);
                }
                catch (System.Exception ex)
                {
                    var message = string.Format("Problem occurred while writing profile configuration. {0}", ex.Message);
                    configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
                }
            }
            return _profileConfigBuilder.ToSection(profile, configIssues);
        }

        /// <summary>
        /// Replaces the whole profile file with the content of the section.
        /// </summary>
        public void WriteProfile(ProfileConfigSection configSection, IList<IConfigIssue> configIssues)
        {
            try
            {
                var path = PathRetriever.GetProfileConfigFilePath();
                if (configSection != null)
                {
                    _profileConfigSerializer.Write(path, _profileConfigBuilder.FromSection(configSection));
                }
            }
            catch (System.Exception ex)
            {
                var message = string.Format("Problem occurred while writing profile configuration. {0}", ex.Message);
                configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
            }
        }
    }
}
