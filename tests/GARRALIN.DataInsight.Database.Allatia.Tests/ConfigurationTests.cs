/*
 * Loads the extension's configuration through the same Unity container the extension builds, with
 * a list-backed IConfigIssuesReporter registered on top so the issues are kept for assertions. The
 * tests write or delete files in the configuration folder. They then check the loaded values, each
 * reported issue's rank and text, and what was written back to disk. The tests share one folder
 * and run one at a time, so those that overwrite files restore them with
 * MagellanStandIn.WriteConfig at the end.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Unity;
using Xunit;

namespace GARRALIN.DataInsight.Database.Allatia.Tests
{
    /// <summary>
    /// The configuration files (022) as the extension's container loads them.
    /// </summary>
    public class ConfigurationTests
    {
        /// <summary>
        /// Keeps every reported issue instead of showing it or throwing, so warnings and errors
        /// alike reach the assertions.
        /// </summary>
        private class IssueList : IConfigIssuesReporter
        {
            public readonly List<IConfigIssue> Issues = new List<IConfigIssue>();

            public void Report(IList<IConfigIssue> issues)
            {
                Issues.AddRange(issues);
            }
        }

        /// <summary>
        /// The folder that holds the common file; the per-environment files are placed beside it.
        /// </summary>
        private static readonly string Folder = Path.GetDirectoryName(PathRetriever.GetCommonConfigFilePath());

        /// <summary>Loads through the extension's registrations, with the issues kept instead of shown.</summary>
        private static IConfigProvider Load(IssueList issues)
        {
            // The reporter is registered after InitializeContainer and before the provider is
            // resolved, so the provider receives this list in place of the reporter that
            // registration supplies.
            var container = AllatiaExtensionRegistry.InitializeContainer();
            container.RegisterInstance<IConfigIssuesReporter>(issues);
            var provider = container.Resolve<IConfigProvider>();
            // Load reads, reports on and writes back the files; the provider's config properties
            // are read only after this call.
            provider.Load();
            return provider;
        }

        [Fact]
        public void MissingFilesAreWrittenWithDefaults()
        {
            // Deleting the whole folder means the load starts with no files at all.
            if (Directory.Exists(Folder)) Directory.Delete(Folder, true);

            // The manager's attributes already carry the default block size of 50 before anything
            // is loaded in this test.
            Assert.Contains("readblocksize=50", (string)new DbMgr().GetAttributes("EViews13 2024-01-15"));

            var issues = new IssueList();
            var provider = Load(issues);
            // Files that did not exist raise no issues; their defaults are used and written to
            // disk.
            Assert.Empty(issues.Issues);
            Assert.Equal(ServerEnvironment.PROD, provider.CommonConfig.Environment);
            Assert.Equal(120, provider.CommonConfig.Timeout);
            Assert.Equal("https://magapi.example/service.asmx", provider.EnvironmentConfig.MagellanApiServiceUrl);
            Assert.Contains(TimeSeriesAttribute.ShortLabel, provider.ProfileConfig.VisibleColumns);
            Assert.True(File.Exists(PathRetriever.GetEnvironmentConfigFilePath(null)));
            Assert.True(File.Exists(PathRetriever.GetProfileConfigFilePath()));
        }

        [Fact]
        public void BadValuesAreReportedAndReplacedByDefaults()
        {
            MagellanStandIn.WriteConfig();
            File.WriteAllText(PathRetriever.GetCommonConfigFilePath(),
                "<config><useProxy>maybe</useProxy><detectProxySettings>no</detectProxySettings><timeout>0</timeout>" +
                "<connectionTimeout>45</connectionTimeout></config>");
            File.WriteAllText(PathRetriever.GetProfileConfigFilePath(),
                "<config><visibleColumns><column>unit</column><column>Colour</column></visibleColumns></config>");

            var issues = new IssueList();
            var provider = Load(issues);

            // "maybe" is not a boolean and a timeout of 0 is refused, so both fall back to their
            // defaults, False and 120. A connectionTimeout of 45 is kept. The absent
            // seriesPerEViewsRead gets 50 with an Info issue.
            Assert.False(provider.CommonConfig.UseProxy);
            Assert.Equal(120, provider.CommonConfig.Timeout);
            Assert.Equal(45, provider.CommonConfig.ConnectionTimeout);
            Assert.Equal(50, provider.CommonConfig.SeriesPerEViewsRead);
            // Column names are matched without regard to case, so "unit" becomes Unit, and an
            // unknown name is dropped with a warning.
            Assert.Equal(new[] { TimeSeriesAttribute.Unit }, provider.ProfileConfig.VisibleColumns);
            // Each issue is flattened to "Rank: Message" text so every expected line can be
            // matched exactly.
            var messages = issues.Issues.Select(i => i.Rank + ": " + i.Message).ToList();
            Assert.Contains("Warning: UseProxy parameter is invalid so default value will be used: False", messages);
            Assert.Contains("Warning: Timeout parameter is invalid so default value will be used: 120", messages);
            Assert.Contains("Info: SeriesPerEViewsRead parameter is not provided so default value will be used: 50", messages);
            Assert.Contains("Warning: Visible column name is invalid: Colour", messages);
            // Exactly four issues are raised; the detectProxySettings value "no" produces none of
            // its own.
            Assert.Equal(4, messages.Count);

            // An unreadable file is reported and replaced by the defaults.
            File.WriteAllText(PathRetriever.GetCommonConfigFilePath(), "<config><timeout>");
            // A fresh list, so only this load's issues are checked.
            issues = new IssueList();
            provider = Load(issues);
            Assert.Equal(120, provider.CommonConfig.Timeout);
            Assert.Contains(issues.Issues, i => i.Message.StartsWith("Problem occurred while reading common configuration"));
            // The unreadable file is replaced on disk by one that holds the default timeout.
            Assert.Contains("<timeout>120</timeout>", File.ReadAllText(PathRetriever.GetCommonConfigFilePath()));
            // Restores the shared files for the tests that follow.
            MagellanStandIn.WriteConfig();
        }

        [Fact]
        public void TheEnvironmentNamedInTheCommonFileChoosesItsFile()
        {
            MagellanStandIn.WriteConfig();
            // The environment value is padded with spaces and written in lower case, yet it
            // selects QA.
            File.WriteAllText(PathRetriever.GetCommonConfigFilePath(),
                "<config><environment> qa </environment><useProxy>False</useProxy><detectProxySettings>False</detectProxySettings>" +
                "<timeout>120</timeout><connectionTimeout>30</connectionTimeout><seriesPerEViewsRead>50</seriesPerEViewsRead></config>");
            // The QA environment's file sits in the same folder under the name edn.qa.config.
            var qaFile = Path.Combine(Folder, "edn.qa.config");
            // The QA file gives an http API address and no proxy address, which the assertions
            // below depend on.
            File.WriteAllText(qaFile, "<config><magellanApiServiceUrl>http://qa-api.example/service.asmx</magellanApiServiceUrl><applicationName>QA app</applicationName></config>");

            var issues = new IssueList();
            var provider = Load(issues);

            Assert.Equal(ServerEnvironment.QA, provider.CommonConfig.Environment);
            Assert.Equal("QA app", provider.EnvironmentConfig.ApplicationName);
            // Every http address is turned into https, in the file too.
            Assert.Equal("https://qa-api.example/service.asmx", provider.EnvironmentConfig.MagellanApiServiceUrl);
            Assert.Contains("https://qa-api.example/service.asmx", File.ReadAllText(qaFile));
            // A blank address falls back to the default environment's.
            Assert.Equal("https://mag.example/service.asmx", provider.EnvironmentConfig.MagellanProxyServiceUrl);
            // The missing proxy address is the only issue this load reports.
            Assert.Equal("Warning: MagellanProxyServiceUrl parameter is not provided so default value will be used",
                issues.Issues.Select(i => i.Rank + ": " + i.Message).Single());

            // The QA file is removed and the shared files are restored, so later tests load the
            // default environment.
            File.Delete(qaFile);
            MagellanStandIn.WriteConfig();
        }
    }
}
