/*
 * Converts between the text-based CommonConfig that is read from XML and the typed
 * CommonConfigSection that the program uses, and builds a default config to write when none
 * exists. ToSection checks each setting: a blank value takes its default with an Info issue, a
 * value that does not parse takes its default with a Warning issue, and a parsed value is used as
 * it is. Issues are only appended to the caller's list. FromSection goes the other way and formats
 * every typed value back to invariant-culture text, so a config that passes through both is
 * rewritten with normalized values such as True and False.
 */
using System;
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using System.Globalization;
using System.Text.RegularExpressions;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class CommonConfigBuilder : ICommonConfigBuilder
    {
        /// <summary>
        /// These defaults are used both when a new file is written and when a setting is blank or
        /// invalid.
        /// </summary>
        private const int DefaultTimeout = 120;
        private const int DefaultConnectionTimeout = 30;
        private const int DefaultSeriesPerEViewsRead = 50;
        private const bool DefaultUseProxy = false;
        private const bool DefaultDetectProxySettings = false;
        private const bool DefaultEnableProxyRedirect = false;
        private const bool DefaultDisableKeepAlive = false;
#pragma warning disable 169
        /// <summary>
        /// The invariant culture keeps numbers and booleans in the file independent of the user's
        /// locale, both when formatting and when parsing.
        /// </summary>
        private readonly CultureInfo _cultureInfo = CultureInfo.InvariantCulture;
#pragma warning restore 169
        private readonly IEnvironmentHelper _environmentHelper;
#pragma warning disable 169
        /// <summary>
        /// Accepts true or yes in any case, with whitespace around it allowed; text such as 1 or on
        /// does not count as true.
        /// </summary>
        private readonly Regex _regexTrue = 
            new Regex(@"^\s*(true|yes)\s*$", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant | RegexOptions.Compiled);
#pragma warning restore 169
#pragma warning disable 169
        /// <summary>
        /// Accepts false or no in the same way; text that matches neither regex makes GetBoolean
        /// return null.
        /// </summary>
        private readonly Regex _regexFalse =
            new Regex(@"^\s*(false|no)\s*$", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant | RegexOptions.Compiled);
#pragma warning restore 169

        public CommonConfigBuilder(IEnvironmentHelper environmentHelper)
        {
            _environmentHelper = environmentHelper;
        }

        /// <summary>
        /// Environment is left null, so the written file names no environment. The proxy block gets
        /// empty strings and the default flags.
        /// </summary>
        public CommonConfig Create()
        {
            var proxyConfig = CreateProxyConfig();
            return new CommonConfig
            {
                Environment = null,
                UseProxy = DefaultUseProxy.ToString(_cultureInfo),
                DetectProxySettings = DefaultDetectProxySettings.ToString(_cultureInfo),
                ProxySettings = proxyConfig,
                Timeout = DefaultTimeout.ToString(_cultureInfo),
                ConnectionTimeout = DefaultConnectionTimeout.ToString(_cultureInfo),
                SeriesPerEViewsRead = DefaultSeriesPerEViewsRead.ToString(_cultureInfo)
            };
        }

        /// <summary>
        /// Takes a parsed file and returns a complete section, with each missing or bad value
        /// replaced by its default and reported. For example, a Timeout of "0" or "abc" gives 120
        /// with a Warning, a blank Timeout gives 120 with an Info, and " 45 " gives 45.
        /// </summary>
        public CommonConfigSection ToSection(CommonConfig config, IList<IConfigIssue> configIssues)
        {
            var result = new CommonConfigSection();

            var environment = _environmentHelper.GetEnvironment(config.Environment);
            // With EnvironmentHelper, null comes back only for a non-blank code it does not
            // recognize, because a blank code already maps to the default environment.
            if (environment != null)
            {
                result.Environment = environment.Value;
            }
            else
            {
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                    string.Format("Enviroment could not be resolved from code: {0} so default value will be used", config.Environment)));
                result.Environment = _environmentHelper.DefaultEnvironment;
            }

            if (config.UseProxy.IsNotBlank())
            {
                // "yes" and "no" are accepted here, but FromSection writes them back as True and
                // False.
                var useProxy = GetBoolean(config.UseProxy);
                if (useProxy != null)
                {
                    result.UseProxy = (bool)useProxy;
                }
                else
                {
                    result.UseProxy = DefaultUseProxy;
                    configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("UseProxy parameter is invalid so default value will be used: {0}", DefaultUseProxy.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.UseProxy = DefaultUseProxy;
                configIssues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("UseProxy parameter is not provided so default value will be used: {0}", DefaultUseProxy.ToString(_cultureInfo))));
            }

            if (config.DetectProxySettings.IsNotBlank())
            {
                var detectProxy = GetBoolean(config.DetectProxySettings);
                if (detectProxy != null)
                {
                    result.DetectProxySettings = (bool) detectProxy;
                }
                else
                {
                    result.DetectProxySettings = DefaultDetectProxySettings;
                    configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("DetectProxySettings parameter is invalid so default value will be used: {0}", DefaultDetectProxySettings.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.DetectProxySettings = DefaultDetectProxySettings;
                configIssues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("DetectProxySettings parameter is not provided so default value will be used: {0}", DefaultDetectProxySettings.ToString(_cultureInfo))));
            }

            // Zero, negative numbers, decimals and values beyond the int range all fail
            // GetPositiveInteger and are treated as invalid.
            if (config.Timeout.IsNotBlank())
            {
                var timeout = GetPositiveInteger(config.Timeout);
                if (timeout != null)
                {
                    result.Timeout = (int)timeout;
                }
                else
                {
                    result.Timeout = DefaultTimeout;
                    configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("Timeout parameter is invalid so default value will be used: {0}", DefaultTimeout.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.Timeout = DefaultTimeout;
                configIssues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("Timeout parameter is not provided so default value will be used: {0}", DefaultTimeout.ToString(_cultureInfo))));
            }

            if (config.ConnectionTimeout.IsNotBlank())
            {
                var connTimeout = GetPositiveInteger(config.ConnectionTimeout);
                if (connTimeout != null)
                {
                    result.ConnectionTimeout = (int)connTimeout;
                }
                else
                {
                    result.ConnectionTimeout = DefaultConnectionTimeout;
                    configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("ConnectionTimeout parameter is invalid so default value will be used: {0}", DefaultConnectionTimeout.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.ConnectionTimeout = DefaultConnectionTimeout;
                configIssues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("ConnectionTimeout parameter is not provided so default value will be used: {0}", DefaultConnectionTimeout.ToString(_cultureInfo))));
            }

            if (config.SeriesPerEViewsRead.IsNotBlank())
            {
                var seriesPerEViewsRead = GetPositiveInteger(config.SeriesPerEViewsRead);
                if (seriesPerEViewsRead != null)
                {
                    result.SeriesPerEViewsRead = (int)seriesPerEViewsRead;
                }
                else
                {
                    result.SeriesPerEViewsRead = DefaultSeriesPerEViewsRead;
                    configIssues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("SeriesPerEViewsRead parameter is invalid so default value will be used: {0}", DefaultSeriesPerEViewsRead.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.SeriesPerEViewsRead = DefaultSeriesPerEViewsRead;
                configIssues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("SeriesPerEViewsRead parameter is not provided so default value will be used: {0}", DefaultSeriesPerEViewsRead.ToString(_cultureInfo))));
            }

            // The proxy settings are converted last, so their issues come after the top-level ones
            // in the list.
            result.ProxySettings = ToProxySection(config.ProxySettings, configIssues);

            return result;
        }

        /// <summary>
        /// A missing proxy element is not reported. It is swapped for the default proxy config,
        /// whose flag texts parse cleanly, so no issue is added for it.
        /// </summary>
        private ProxyConfigSection ToProxySection(ProxyConfig proxyConfig, IList<IConfigIssue> issues)
        {
            if (proxyConfig == null)
            {
                proxyConfig = CreateProxyConfig();
            }

            // The server, port and credentials are copied as text without any check; only the two
            // flags are parsed.
            var result = new ProxyConfigSection
            {
                Server = proxyConfig.Server,
                Port = proxyConfig.Port,
                Username = proxyConfig.Username,
                Password = proxyConfig.Password
            };

            // Follows the same blank, invalid or parsed pattern as the top-level booleans, with
            // its own default.
            if (proxyConfig.EnableProxyRedirect.IsNotBlank())
            {
                var enable = GetBoolean(proxyConfig.EnableProxyRedirect);
                if (enable != null)
                {
                    result.EnableProxyRedirect = (bool)enable;
                }
                else
                {
                    result.EnableProxyRedirect = DefaultEnableProxyRedirect;
                    issues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("EnableProxyRedirect parameter is invalid so default value will be used: {0}", DefaultEnableProxyRedirect.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.EnableProxyRedirect = DefaultEnableProxyRedirect;
                issues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("EnableProxyRedirect parameter is not provided so default value will be used: {0}", DefaultEnableProxyRedirect.ToString(_cultureInfo))));
            }

            if (proxyConfig.DisableKeepAlive.IsNotBlank())
            {
                var disable = GetBoolean(proxyConfig.DisableKeepAlive);
                if (disable != null)
                {
                    result.DisableKeepAlive = (bool)disable;
                }
                else
                {
                    result.DisableKeepAlive = DefaultDisableKeepAlive;
                    issues.Add(CreateIssue(ConfigIssueRank.Warning,
                        string.Format("DisableKeepAlive parameter is invalid so default value will be used: {0}", DefaultDisableKeepAlive.ToString(_cultureInfo))));
                }
            }
            else
            {
                result.DisableKeepAlive = DefaultDisableKeepAlive;
                issues.Add(CreateIssue(ConfigIssueRank.Info,
                    string.Format("DisableKeepAlive parameter is not provided so default value will be used: {0}", DefaultDisableKeepAlive.ToString(_cultureInfo))));
            }

            return result;
        }

        /// <summary>
        /// Reverse of ToSection, with no checks: each value is formatted as invariant text. With
        /// EnvironmentHelper, PROD maps to a null code, so XmlSerializer leaves the environment
        /// element out of the written file.
        /// </summary>
        public CommonConfig FromSection(CommonConfigSection configSection)
        {
            var proxyConfig = FromProxySection(configSection.ProxySettings);
            return new CommonConfig
            {
                Environment = _environmentHelper.GetConfigCode(configSection.Environment),
                UseProxy = configSection.UseProxy.ToString(_cultureInfo),
                DetectProxySettings = configSection.DetectProxySettings.ToString(_cultureInfo),
                ProxySettings = proxyConfig,
                Timeout = configSection.Timeout.ToString(_cultureInfo),
                ConnectionTimeout = configSection.ConnectionTimeout.ToString(_cultureInfo),
                SeriesPerEViewsRead = configSection.SeriesPerEViewsRead.ToString(_cultureInfo)
            };
        }

        /// <summary>
        /// A null section yields the default proxy config, which matches what ToProxySection uses
        /// when the element is missing.
        /// </summary>
        private ProxyConfig FromProxySection(ProxyConfigSection proxySection)
        {
            if (proxySection == null)
            {
                return CreateProxyConfig();
            }

            return new ProxyConfig
            {
                Server = proxySection.Server,
                Port = proxySection.Port,
                Username = proxySection.Username,
                Password = proxySection.Password,
                EnableProxyRedirect = proxySection.EnableProxyRedirect.ToString(_cultureInfo),
                DisableKeepAlive = proxySection.DisableKeepAlive.ToString(_cultureInfo)
            };
        }

        /// <summary>
        /// Empty strings rather than nulls make the server, port and credential elements appear,
        /// empty, in a written file.
        /// </summary>
        private ProxyConfig CreateProxyConfig()
        {
            return new ProxyConfig
            {
                Server = string.Empty,
                Port = string.Empty,
                Username = string.Empty,
                Password = string.Empty,

                EnableProxyRedirect = DefaultEnableProxyRedirect.ToString(_cultureInfo),
                DisableKeepAlive = DefaultDisableKeepAlive.ToString(_cultureInfo)
            };
        }

        /// <summary>
        /// Returns true, false, or null for text that matches neither regex. Callers check
        /// IsNotBlank before calling, because Regex.IsMatch throws on null.
        /// </summary>
        private bool? GetBoolean(string text)
        {
            if (_regexTrue.IsMatch(text))
            {
                return true;
            }
            if (_regexFalse.IsMatch(text))
            {
                return false;
            }
            return null;
        }

        /// <summary>
        /// Parses with the invariant culture and allows surrounding whitespace and a sign. Only
        /// values from 1 to int.MaxValue are returned; anything else gives null. For example, "+30"
        /// gives 30, while "-5" and "30.0" give null.
        /// </summary>
        private int? GetPositiveInteger(string text)
        {
            int value;
            return int.TryParse(text, NumberStyles.Integer, _cultureInfo, out value) && value > 0 ? (int?)value : null;
        }

        /// <summary>
        /// Because this is virtual, a subclass can replace the issue objects; every issue this
        /// class creates goes through here.
        /// </summary>
        protected virtual IConfigIssue CreateIssue(ConfigIssueRank rank, string message)
        {
            return new ConfigIssue(rank, message);
        }
    }
}
