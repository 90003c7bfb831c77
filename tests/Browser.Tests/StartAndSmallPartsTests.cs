/*
 * Covers start-up and a few small pieces of the desktop program: a Prism UnityBootstrapper
 * subclass with three recording modules, the configuration issue reporter, the exception view
 * model, and the graph preview's check of which series it can draw. The shell step and each
 * module's Initialize append to the shared static Started list. The bootstrap test therefore
 * clears that list first and then reads the order of calls from it.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using ExcepptionBox;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Magellan.Graph;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.UnityExtensions;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using Models.Timeseries;
using Models.Timeseries.Attributes;
using SeriesGraphPreview.ViewModels;
using Xunit;

namespace Browser.Tests
{
    public class StartAndSmallPartsTests
    {
        // ---- Bootstrap: shell first, then the catalog's modules in order, built by the container.

        static readonly List<string> Started = new List<string>();

        /// <summary>
        /// Takes the constructor dependencies the container supplies to a module, keeping only the
        /// region manager, and on Initialize records its concrete type name in Started.
        /// </summary>
        class ModuleBase : IModule
        {
            public readonly IRegionManager Regions;
            public ModuleBase(IUnityContainer container, IRegionManager regions, IEventAggregator events) { Regions = regions; }
            public void Initialize() { Started.Add(GetType().Name); }
        }
        class First : ModuleBase { public First(IUnityContainer c, IRegionManager r, IEventAggregator e) : base(c, r, e) { } }
        class Second : ModuleBase { public Second(IUnityContainer c, IRegionManager r, IEventAggregator e) : base(c, r, e) { } }
        class Third : ModuleBase { public Third(IUnityContainer c, IRegionManager r, IEventAggregator e) : base(c, r, e) { } }

        class TestBootstrapper : UnityBootstrapper
        {
            public readonly List<ModuleInfo> Modules = new List<ModuleInfo>();
            public IUnityContainer TheContainer { get { return Container; } }

            protected override void ConfigureModuleCatalog()
            {
                // Modules are added in the order Second, First, Third, which is neither
                // alphabetical nor declaration order, so the assertion can tell catalog order
                // apart from either.
                foreach (var type in new[] { typeof(Second), typeof(First), typeof(Third) })
                {
                    // WhenAvailable has the module manager initialize each module during Run; the
                    // module type is located by its assembly-qualified name.
                    var info = new ModuleInfo { ModuleName = type.Name, ModuleType = type.AssemblyQualifiedName, InitializationMode = InitializationMode.WhenAvailable };
                    Modules.Add(info);
                    ModuleCatalog.AddModule(info);
                }
            }

            /// <summary>
            /// A plain DependencyObject serves as the shell, so no window is created.
            /// </summary>
            protected override DependencyObject CreateShell() { return new DependencyObject(); }

            protected override void InitializeShell()
            {
                base.InitializeShell();
                // Records whether the shell already has a region manager attached; the test
                // expects this entry before any module's.
                Started.Add("shell:" + (RegionManager.GetRegionManager(Shell) != null));
            }
        }

        [Fact]
        public void BootstrapperShowsTheShellThenInitializesModulesInCatalogOrder()
        {
            // Started is static and shared, so entries left by an earlier run are cleared first.
            Started.Clear();
            var bootstrapper = new TestBootstrapper();

            bootstrapper.Run();

            Assert.Equal(new[] { "shell:True", "Second", "First", "Third" }, Started);
            Assert.All(bootstrapper.Modules, m => Assert.Equal(ModuleState.Initialized, m.State));
            var container = bootstrapper.TheContainer;
            // IRegionManager and the concrete RegionManager resolve to one instance, and the
            // global ServiceLocator returns the container's own event aggregator.
            Assert.Same(container.Resolve<IRegionManager>(), container.Resolve<RegionManager>());
            Assert.Same(container.Resolve<IEventAggregator>(), ServiceLocator.Current.GetInstance<IEventAggregator>());
            // The bootstrap registers no configuration provider of its own.
            Assert.Null(container.TryResolve<IConfigProvider>());
        }

        [Fact]
        public void ConfigurationErrorsStopTheStartAndWarningsDoNot()
        {
            var reporter = new ConfigIssuesReporter();
            var warning = new ConfigIssue(ConfigIssueRank.Warning, "profile missing, defaults used");
            var error = new ConfigIssue(ConfigIssueRank.Error, "no proxy service address");

            reporter.Report(new List<IConfigIssue> { warning });
            // A list holding only a warning passes. Once an error is present, Report throws, and
            // the message names the error but not the warning's text.
            var ex = Assert.Throws<Exception>(() => reporter.Report(new List<IConfigIssue> { warning, error }));

            Assert.Contains("Error: no proxy service address", ex.Message);
            Assert.DoesNotContain("defaults used", ex.Message);
        }

        // ---- Error box.

        [Fact]
        public void ErrorBoxShowsTheMessageAndTheInnerMessageAboveTheStackTrace()
        {
            Exception caught = null;
            // The exception is actually thrown and caught, not just constructed, so it carries a
            // stack trace for Details to include.
            try { throw new InvalidOperationException("outer", new TimeoutException("inner")); }
            catch (Exception ex) { caught = ex; }

            var model = new ExceptionViewModel(caught);
            // A null exception gives empty Message and Details instead of failing.
            var empty = new ExceptionViewModel(null);

            Assert.Equal("outer", model.Message);
            // Details begins with the inner exception's message on its own line, followed by the
            // stack trace, which names this test method.
            Assert.StartsWith("inner" + Environment.NewLine, model.Details);
            Assert.Contains(nameof(ErrorBoxShowsTheMessageAndTheInnerMessageAboveTheStackTrace), model.Details);
            Assert.Equal("", empty.Message + empty.Details);
        }

        // ---- Graph preview: which series can be drawn.

        class Settings : IGraphPreviewSettings
        {
            /// <summary>
            /// MaxObservations reads this field on every call, so lowering it after the model is
            /// built changes what the model sees.
            /// </summary>
            public int Max = 50;
            public System.Drawing.Color[] SeriesColors { get { return null; } }
            public double MinValue { get { return -1e27; } }
            public double MaxValue { get { return 1e27; } }
            public int MaxObservations { get { return Max; } }
        }

        [Fact]
        public void GraphPreviewDrawsOnlySeriesWithTwoDatesAndSomeValues()
        {
            var settings = new Settings();
            // The second constructor argument is null; only IsInitialStateValid is exercised.
            var model = new GraphPreviewModel(settings, null);
            Func<DateTime, DateTime, double[], TimeseriesModel> series = (start, end, values) => new TimeseriesModel
            {
                StartDate = new DateTimeAttribute(start),
                EndDate = new DateTimeAttribute(end),
                Values = values
            };
            var jan = new DateTime(2020, 1, 1);
            var feb = new DateTime(2020, 2, 1);

            // A NaN among the values is accepted as long as at least one value is a number.
            Assert.True(model.IsInitialStateValid(series(jan, feb, new[] { double.NaN, 2.0 })));
            // The rejected cases, in order: equal start and end dates, a minimum start date, no
            // values, a single value, and values that are all NaN.
            Assert.False(model.IsInitialStateValid(series(jan, jan, new[] { 1.0, 2.0 })));
            Assert.False(model.IsInitialStateValid(series(DateTime.MinValue, feb, new[] { 1.0, 2.0 })));
            Assert.False(model.IsInitialStateValid(series(jan, feb, null)));
            Assert.False(model.IsInitialStateValid(series(jan, feb, new[] { 1.0 })));
            Assert.False(model.IsInitialStateValid(series(jan, feb, new[] { double.NaN, double.NaN })));
            // With the limit lowered to 1, a two-value series that would otherwise pass is
            // rejected, so the number of observations is checked against MaxObservations.
            settings.Max = 1;
            Assert.False(model.IsInitialStateValid(series(jan, feb, new[] { 1.0, 2.0 })));
        }
    }
}
