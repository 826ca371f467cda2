/*
 * Keeps the test layout tree's selection in step with the navigation helper, which is also the
 * view's data context. A click on another item is undone while the helper's CanNavigate returns
 * false; otherwise that item becomes the only selected one. m_selected holds the item the view
 * treats as current.
 */
namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;

    using WPF_Styles.CustomControls;

    using Meltazo.Calibration.Jalvifen.Models.Navigation;

    /// <summary>
    /// Interaction logic for TestLayoutView.xaml
    /// </summary>
    public partial class TestLayoutView : UserControl
    {
        private DefineTestNavigationHelper m_navigationHelper;
        private AnimatedTreeViewItem m_selected = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestLayoutView"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="0")]
        public TestLayoutView(DefineTestNavigationHelper navigationHelper)
        {
            Guard.ArgumentNotNull(navigationHelper, nameof(navigationHelper));

            this.m_navigationHelper = navigationHelper;
            this.DataContext = navigationHelper;
            this.InitializeComponent();
        }

        private void AnimatedTreeViewItem_Selected(object sender, RoutedEventArgs e)
        {
            AnimatedTreeViewItem selected = sender as AnimatedTreeViewItem;
            // The first item selected is adopted as current with no navigation check, so the
            // comparison below finds it equal and does nothing.
            if (null == m_selected)
            {
                m_selected = selected;
            }

            if (m_selected != selected)
            {
                // When navigation is blocked the click is reverted; the Unselected event this
                // raises on the item is ignored because it is not m_selected.
                if (!m_navigationHelper.CanNavigate())
                {
                    selected.IsSelected = false;
                    return;
                }

                this.ExclusiveSelectTreeViewItem(selected);
            }
        }

        private void AnimatedTreeViewItem_Unselected(object sender, RoutedEventArgs e)
        {
            AnimatedTreeViewItem unselected = sender as AnimatedTreeViewItem;

            // Only the current item is guarded: if it loses selection while navigation is blocked,
            // it is selected again.
            if (m_selected == unselected && !m_navigationHelper.CanNavigate())
            {
                this.ExclusiveSelectTreeViewItem(unselected);
            }
        }

        private void ExclusiveSelectTreeViewItem(AnimatedTreeViewItem toSelect)
        {
            // Walks only the tree's top-level items, clearing every other one, selecting toSelect
            // if needed and recording it as current; an item not found in Items is never recorded.
            foreach (AnimatedTreeViewItem treeViewItem in TreeView1.Items)
            {
                if (treeViewItem != toSelect)
                {
                    treeViewItem.IsSelected = false;
                }
                else
                {
                    if (!treeViewItem.IsSelected)
                    {
                        treeViewItem.IsSelected = true;
                    }

                    m_selected = toSelect;
                }
            }
        }
    }
}
