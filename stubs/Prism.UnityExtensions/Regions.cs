// Stand-in for Prism 4's regions (Prism is not served; see ../Prism/Events.cs). A region is a named
// place in the shell that shows one active view at a time; the shell names it in XAML with the
// RegionName attached property on a ContentControl. Only the members the browser calls.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Microsoft.Practices.ServiceLocation;

[assembly: XmlnsDefinition("http://www.codeplex.com/prism", "Microsoft.Practices.Prism.Regions")]

namespace Microsoft.Practices.Prism.Regions
{
    public interface IRegion
    {
        string Name { get; }

        object ActiveView { get; }

        void Add(object view);

        void Activate(object view);
    }

    /// <summary>
    /// Holds its views; the first view added becomes active while none is, and activating a view
    /// hands it to the host (a ContentControl's Content).
    /// </summary>
    public class Region : IRegion
    {
        private readonly List<object> _views = new List<object>();
        private readonly Action<object> _show;

        public Region(string name, Action<object> show)
        {
            Name = name;
            _show = show;
        }

        public string Name { get; private set; }

        public object ActiveView { get; private set; }

        public void Add(object view)
        {
            _views.Add(view);
            if (ActiveView == null)
                Activate(view);
        }

        public void Activate(object view)
        {
            if (!_views.Contains(view))
                throw new ArgumentException("The view is not in region " + Name + ".");
            ActiveView = view;
            if (_show != null)
                _show(view);
        }
    }

    public class RegionCollection
    {
        private readonly Dictionary<string, IRegion> _regions = new Dictionary<string, IRegion>();
        private readonly Dictionary<string, List<Action<IRegion>>> _waiting = new Dictionary<string, List<Action<IRegion>>>();

        public IRegion this[string regionName]
        {
            get
            {
                IRegion region;
                if (!_regions.TryGetValue(regionName, out region))
                    throw new KeyNotFoundException("No region named " + regionName + ".");
                return region;
            }
        }

        public bool ContainsRegionWithName(string regionName)
        {
            return _regions.ContainsKey(regionName);
        }

        public void Add(IRegion region)
        {
            _regions.Add(region.Name, region);
            List<Action<IRegion>> actions;
            if (_waiting.TryGetValue(region.Name, out actions))
            {
                _waiting.Remove(region.Name);
                actions.ForEach(a => a(region));
            }
        }

        /// <summary>Runs the action on the region now if it exists, otherwise once it is added.</summary>
        internal void WhenAdded(string regionName, Action<IRegion> action)
        {
            if (_regions.ContainsKey(regionName))
            {
                action(_regions[regionName]);
                return;
            }
            List<Action<IRegion>> actions;
            if (!_waiting.TryGetValue(regionName, out actions))
                _waiting[regionName] = actions = new List<Action<IRegion>>();
            actions.Add(action);
        }
    }

    public interface IRegionManager
    {
        RegionCollection Regions { get; }
    }

    public class RegionManager : IRegionManager
    {
        private static readonly List<DependencyObject> PendingHosts = new List<DependencyObject>();

        public static readonly DependencyProperty RegionNameProperty =
            DependencyProperty.RegisterAttached("RegionName", typeof(string), typeof(RegionManager),
                new PropertyMetadata(null, OnRegionNameChanged));

        public static readonly DependencyProperty RegionManagerProperty =
            DependencyProperty.RegisterAttached("RegionManager", typeof(IRegionManager), typeof(RegionManager),
                new PropertyMetadata(null));

        public RegionManager()
        {
            Regions = new RegionCollection();
        }

        public RegionCollection Regions { get; private set; }

        public static string GetRegionName(DependencyObject element)
        {
            return (string)element.GetValue(RegionNameProperty);
        }

        public static void SetRegionName(DependencyObject element, string value)
        {
            element.SetValue(RegionNameProperty, value);
        }

        public static IRegionManager GetRegionManager(DependencyObject element)
        {
            return (IRegionManager)element.GetValue(RegionManagerProperty);
        }

        public static void SetRegionManager(DependencyObject element, IRegionManager value)
        {
            element.SetValue(RegionManagerProperty, value);
        }

        private static void OnRegionNameChanged(DependencyObject host, DependencyPropertyChangedEventArgs e)
        {
            lock (PendingHosts)
                PendingHosts.Add(host);
        }

        /// <summary>
        /// Creates the regions named in XAML so far, each in the region manager of the nearest
        /// element up the logical tree that has one.
        /// </summary>
        public static void UpdateRegions()
        {
            lock (PendingHosts)
            {
                foreach (var host in PendingHosts.ToArray())
                {
                    var manager = FindRegionManager(host);
                    if (manager == null)
                        continue;
                    PendingHosts.Remove(host);
                    manager.Regions.Add(new Region(GetRegionName(host), view => ShowInHost(host, view)));
                }
            }
        }

        private static IRegionManager FindRegionManager(DependencyObject element)
        {
            for (var current = element; current != null; current = LogicalTreeHelper.GetParent(current))
            {
                var manager = GetRegionManager(current);
                if (manager != null)
                    return manager;
            }
            return null;
        }

        private static void ShowInHost(DependencyObject host, object view)
        {
            ((ContentControl)host).Content = view;
        }
    }

    public static class RegionManagerExtensions
    {
        /// <summary>
        /// The view is built through the service locator and added to the region, at once if the
        /// region exists, otherwise when it is created.
        /// </summary>
        public static IRegionManager RegisterViewWithRegion(this IRegionManager regionManager, string regionName, Type viewType)
        {
            regionManager.Regions.WhenAdded(regionName, region => region.Add(ServiceLocator.Current.GetInstance(viewType)));
            return regionManager;
        }
    }

    /// <summary>Passed to navigation callbacks; the browser reads none of its members.</summary>
    public class NavigationContext
    {
    }
}
