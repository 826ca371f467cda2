// Stand-in for Prism 5's Microsoft.Practices.Prism.Regions: named regions holding views, view discovery
// (RegisterViewWithRegion), navigation by view name and ViewSortHint ordering. The region manager holds no
// WPF types: a region is created when XAML names it or when code first asks for it, so view models run without WPF.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Microsoft.Practices.ServiceLocation;

namespace Microsoft.Practices.Prism.Regions
{
    public interface IRegionManager
    {
        IRegionCollection Regions { get; }
        IRegionManager RegisterViewWithRegion(string regionName, Func<object> getContentDelegate);
        void RequestNavigate(string regionName, string source);
    }

    public interface IRegionCollection
    {
        IRegion this[string regionName] { get; }
        bool ContainsRegionWithName(string regionName);
    }

    public interface IRegion
    {
        string Name { get; }
        IEnumerable<object> Views { get; }
        IEnumerable<object> ActiveViews { get; }
        IRegionManager Add(object view, string viewName);
        void Remove(object view);
        object GetView(string viewName);
        void Activate(object view);
        void Deactivate(object view);
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ViewSortHintAttribute : Attribute
    {
        public ViewSortHintAttribute(string hint)
        {
            Hint = hint;
        }

        public string Hint { get; private set; }
    }

    public class RegionManager : IRegionManager
    {
        private readonly RegionCollection m_regions;
        private readonly Dictionary<string, List<Func<object>>> m_registeredViews = new Dictionary<string, List<Func<object>>>();

        public RegionManager()
        {
            m_regions = new RegionCollection(this);
            Current = this;
        }

        /// <summary>The region manager that regions named in XAML join (the last one made, i.e. the bootstrapper's).</summary>
        internal static RegionManager Current { get; private set; }

        public IRegionCollection Regions { get { return m_regions; } }

        /// <summary>Adds the view now if the region exists, else when it is made.</summary>
        public IRegionManager RegisterViewWithRegion(string regionName, Func<object> getContentDelegate)
        {
            if (getContentDelegate == null)
                throw new ArgumentNullException("getContentDelegate");
            List<Func<object>> list;
            if (!m_registeredViews.TryGetValue(regionName, out list))
                m_registeredViews[regionName] = list = new List<Func<object>>();
            list.Add(getContentDelegate);
            if (m_regions.ContainsRegionWithName(regionName))
                m_regions.GetOrCreate(regionName).Add(getContentDelegate());
            return this;
        }

        /// <summary>Activates the view of the region whose type is named <paramref name="source"/>, resolving it by that name if the region has none.</summary>
        public void RequestNavigate(string regionName, string source)
        {
            if (source == null)
                throw new ArgumentNullException("source");
            Region region = m_regions.GetOrCreate(regionName);
            // Only the view's type name is matched. Prism 5 also asks INavigationAware views
            // whether they are the target and keeps a navigation journal; neither happens here.
            object view = region.Views.FirstOrDefault(v => v.GetType().Name == source || v.GetType().FullName == source);
            if (view == null)
            {
                view = ServiceLocator.Current.GetInstance<object>(source);
                region.Add(view);
            }
            region.Activate(view);
        }

        internal void OnRegionCreated(Region region)
        {
            List<Func<object>> list;
            if (m_registeredViews.TryGetValue(region.Name, out list))
                foreach (var factory in list)
                    region.Add(factory());
        }

        /// <summary>XAML: prism:RegionManager.RegionName="..." makes the named region and shows its views in the control.</summary>
        public static void SetRegionName(DependencyObject regionTarget, string regionName)
        {
            // The region is made at once, whereas Prism defers creating it until the control is
            // loaded and a region manager is found through its element tree.
            RegionAdapter.Attach(regionTarget, regionName);
        }

        public static string GetRegionName(DependencyObject regionTarget)
        {
            return RegionAdapter.NameOf(regionTarget);
        }
    }

    internal class RegionCollection : IRegionCollection
    {
        private readonly RegionManager m_owner;
        private readonly Dictionary<string, Region> m_regions = new Dictionary<string, Region>();

        public RegionCollection(RegionManager owner)
        {
            m_owner = owner;
        }

        public IRegion this[string regionName]
        {
            // An unknown name creates the region here, whereas Prism's region collection throws
            // KeyNotFoundException.
            get { return GetOrCreate(regionName); }
        }

        internal Region GetOrCreate(string regionName)
        {
            if (string.IsNullOrEmpty(regionName))
                throw new ArgumentException("The region name cannot be null or empty.", "regionName");
            Region region;
            if (!m_regions.TryGetValue(regionName, out region))
            {
                region = new Region(regionName, m_owner);
                m_regions[regionName] = region;
                m_owner.OnRegionCreated(region);
            }
            return region;
        }

        public bool ContainsRegionWithName(string regionName)
        {
            return m_regions.ContainsKey(regionName);
        }
    }

    /// <summary>A live view of a region's views, in sort order.</summary>
    internal class ViewsCollection : IEnumerable<object>
    {
        private readonly Func<IEnumerable<object>> m_source;

        public ViewsCollection(Func<IEnumerable<object>> source)
        {
            m_source = source;
        }

        /// <summary>
        /// The views are re-sorted on each enumeration and no collection-change notification is
        /// raised, whereas Prism's views collection implements INotifyCollectionChanged.
        /// </summary>
        public IEnumerator<object> GetEnumerator() { return m_source().GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    internal class Region : IRegion
    {
        private readonly RegionManager m_regionManager;
        private readonly List<KeyValuePair<string, object>> m_views = new List<KeyValuePair<string, object>>();
        private readonly List<object> m_activeViews = new List<object>();

        internal Region(string name, RegionManager regionManager)
        {
            Name = name;
            m_regionManager = regionManager;
            Views = new ViewsCollection(() => Sorted(m_views.Select(v => v.Value)));
            ActiveViews = new ViewsCollection(() => Sorted(m_activeViews));
        }

        /// <summary>Raised when views are added, removed, activated or deactivated.</summary>
        internal event EventHandler Changed;

        /// <summary>True for a region shown in a control that shows one view at a time.</summary>
        internal bool SingleActive { get; set; }

        public string Name { get; private set; }

        public IEnumerable<object> Views { get; private set; }

        public IEnumerable<object> ActiveViews { get; private set; }

        internal void Add(object view)
        {
            Add(view, null);
        }

        public IRegionManager Add(object view, string viewName)
        {
            if (view == null)
                throw new ArgumentNullException("view");
            if (m_views.Any(v => ReferenceEquals(v.Value, view)))
                throw new InvalidOperationException("View already exists in region.");
            if (viewName != null && GetView(viewName) != null)
                throw new InvalidOperationException("View with name '" + viewName + "' already exists in the region.");
            m_views.Add(new KeyValuePair<string, object>(viewName, view));
            OnChanged();
            return m_regionManager;
        }

        public void Remove(object view)
        {
            int removed = m_views.RemoveAll(v => ReferenceEquals(v.Value, view));
            if (removed == 0)
                throw new ArgumentException("The region does not contain the specified view.", "view");
            m_activeViews.Remove(view);
            OnChanged();
        }

        public object GetView(string viewName)
        {
            if (string.IsNullOrEmpty(viewName))
                throw new ArgumentException("The provided String argument viewName must not be null or empty.", "viewName");
            return m_views.Where(v => v.Key == viewName).Select(v => v.Value).FirstOrDefault();
        }

        public void Activate(object view)
        {
            if (!m_views.Any(v => ReferenceEquals(v.Value, view)))
                throw new ArgumentException("The region does not contain the specified view.", "view");
            if (SingleActive)
                m_activeViews.Clear();
            if (!m_activeViews.Contains(view))
                m_activeViews.Add(view);
            OnChanged();
        }

        public void Deactivate(object view)
        {
            if (m_activeViews.Remove(view))
                OnChanged();
        }

        private void OnChanged()
        {
            var handler = Changed;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        /// <summary>Views with a ViewSortHint come first, in ordinal order of their hints; the rest keep the order they were added in.</summary>
        private static IEnumerable<object> Sorted(IEnumerable<object> views)
        {
            return views.Select((v, i) => new { View = v, Index = i, Hint = Hint(v) })
                        .OrderBy(x => x.Hint == null ? 1 : 0)
                        .ThenBy(x => x.Hint, StringComparer.Ordinal)
                        .ThenBy(x => x.Index)
                        .Select(x => x.View)
                        .ToList();
        }

        private static string Hint(object view)
        {
            var attribute = (ViewSortHintAttribute)Attribute.GetCustomAttribute(view.GetType(), typeof(ViewSortHintAttribute), true);
            return attribute == null ? null : attribute.Hint;
        }
    }
}
