// Stand-in for Prism 5's region adapters: shows a region's views in the WPF control that XAML names it on
// (ContentControl: the active view; ItemsControl: all views). The only part of the region code that needs WPF.
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace Microsoft.Practices.Prism.Regions
{
    internal static class RegionAdapter
    {
        private static readonly ConditionalWeakTable<DependencyObject, string> s_names = new ConditionalWeakTable<DependencyObject, string>();

        public static string NameOf(DependencyObject target)
        {
            string name;
            return s_names.TryGetValue(target, out name) ? name : null;
        }

        public static void Attach(DependencyObject target, string regionName)
        {
            s_names.Remove(target);
            s_names.Add(target, regionName);
            var manager = RegionManager.Current ?? new RegionManager();
            var region = ((RegionCollection)manager.Regions).GetOrCreate(regionName);
            var contentControl = target as ContentControl;
            var itemsControl = target as ItemsControl;
            if (contentControl != null)
            {
                region.SingleActive = true;
                region.Changed += (s, e) => contentControl.Content = region.ActiveViews.LastOrDefault();
                if (!region.ActiveViews.Any() && region.Views.Any())
                    region.Activate(region.Views.First());
                contentControl.Content = region.ActiveViews.LastOrDefault();
            }
            else if (itemsControl != null)
            {
                region.Changed += (s, e) => Fill(itemsControl, region);
                Fill(itemsControl, region);
            }
        }

        private static void Fill(ItemsControl control, Region region)
        {
            // Existing items are cleared here, whereas Prism's ItemsControl adapter throws
            // InvalidOperationException if the control already has items.
            control.Items.Clear();
            foreach (var view in region.Views)
                control.Items.Add(view);
            // Selection only flows from the region to the control. Prism's Selector adapter also
            // activates views the user selects.
            var selector = control as System.Windows.Controls.Primitives.Selector;
            if (selector != null && region.ActiveViews.Any())
                selector.SelectedItem = region.ActiveViews.Last();
        }
    }
}
