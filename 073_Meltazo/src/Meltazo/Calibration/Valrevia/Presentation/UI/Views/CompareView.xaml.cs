using System.Windows;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Linq;
using System.Collections.Generic;
using CompareModule.ViewModels;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    ///<summary>
    /// This contains UI code and it is the view for the compare module Ui
    ///</summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification = "Template classes are both required in the same file")]
    [ViewSortHint("06")]
    public partial class CompareView : UserControl, IView
    {
        public CompareView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Determines the selected channel in list and hooks the mouse wheel of the list to the scroll viewer
        /// </summary>
        private void instScroll_Loaded(object sender, RoutedEventArgs e)
        {
            GetSelectedListBoxIndex();
            // The handler is registered with handledEventsToo true, so wheel events the list box
            // already handled still reach the outer scroll viewer.
            TestList.AddHandler(ListBoxItem.MouseWheelEvent, new RoutedEventHandler(this.MyMouseWheelH), true);
        }

        private void GetSelectedListBoxIndex()
        {
            // Only CompareViewChannel items are counted, so the index matches the list position
            // only while every item is of that type. If none is selected, the list's SelectedIndex
            // is left unchanged.
            List<CompareViewChannel> compareViewChannellist = TestList.Items.OfType<CompareViewChannel>().ToList();
            int i = 0;
            foreach (var item in compareViewChannellist)
            {
                if (item.IsSelected)
                {
                    TestList.SelectedIndex = i;
                    break;
                }
                i++;
            }
        }

        private void MyMouseWheelH(object sender, RoutedEventArgs e)
        {
            // Delta is positive when the wheel turns away from the user. Subtracting it scrolls
            // up, for example offset 300 with delta 120 gives 180.
            double y = ((MouseWheelEventArgs)e).Delta;
            double x = instScroll.VerticalOffset;
            instScroll.ScrollToVerticalOffset(x - y);
        }

        /// <summary>
        /// When properties box is expanded it enables the check box2 and sets the first, third and fourth
        /// expanders from their check boxes
        /// </summary>
        private void Expander_Expanded_2(object sender, RoutedEventArgs e)
        {
            // The expanders and check boxes are kept in step. Each expander handler re-applies the
            // other expanders from their check boxes, then forces its own expander to match the
            // event.
            checkBox2.IsEnabled = true;
            ExpandFirstExpander();
            ExpandThirdExpander();
            ExpandFourthExpander();
            expander2.IsExpanded = true;
        }

        /// <summary>
        /// When graph area is expanded it enables the check box3 and sets the first, second and fourth
        /// expanders from their check boxes
        /// </summary>
        private void Expander_Expanded_3(object sender, RoutedEventArgs e)
        {
            checkBox3.IsEnabled = true;
            ExpandFirstExpander();
            ExpandSecondExpander();
            ExpandFourthExpander();
            expander3.IsExpanded = true;
        }

        /// <summary>
        /// When result set is expanded it enables the check box4 and sets the rest expanders from their check boxes
        /// </summary>
        private void Expander_Expanded_4(object sender, RoutedEventArgs e)
        {
            checkBox4.IsEnabled = true;
            ExpandFirstExpander();
            ExpandSecondExpander();
            ExpandThirdExpander();
            expander4.IsExpanded = true;
        }

        /// <summary>
        /// To disable check box4 when result set is collapsed and set the other expanders from their check boxes
        /// </summary>
        private void expander4_Collapsed(object sender, RoutedEventArgs e)
        {
            // Collapsing an expander disables its check box, so the user cannot change the pin
            // state of a hidden panel.
            checkBox4.IsEnabled = false;
            ExpandFirstExpander();
            ExpandSecondExpander();
            ExpandThirdExpander();
            expander4.IsExpanded = false;
        }       

        /// <summary>
        /// To disable check box3 when graph area is collapsed and set the other expanders from their check boxes
        /// </summary>
        private void expander3_Collapsed(object sender, RoutedEventArgs e)
        {
            checkBox3.IsEnabled = false;
            ExpandFirstExpander();
            ExpandSecondExpander();
            ExpandFourthExpander();
            expander3.IsExpanded = false;
        }       
        
        /// <summary>       
        /// To disable check box2 when properties box is collapsed and set the other expanders from their check boxes
        /// </summary>
        private void expander2_Collapsed(object sender, RoutedEventArgs e)
        {
            checkBox2.IsEnabled = false;
            ExpandFirstExpander();
            ExpandThirdExpander();
            ExpandFourthExpander();
            expander2.IsExpanded = false;
        }

        /// <summary>
        /// To disable check box1 when channel box is collapsed and set the other expanders from their check boxes
        /// </summary>
        private void expander1_Collapsed(object sender, RoutedEventArgs e)
        {
            checkBox1.IsEnabled = false;
            ExpandSecondExpander();
            ExpandThirdExpander();
            ExpandFourthExpander();
            expander1.IsExpanded = false;
        }
        /// <summary>
        /// When channel box is expanded it enables the check box1 and sets the other expanders from their check boxes
        /// </summary>
        private void expander1_Expanded(object sender, RoutedEventArgs e)
        {
            // The Expanded event can fire while InitializeComponent is still building the tree,
            // before the later check boxes exist. Without this guard the helpers would dereference
            // null fields.
            if (checkBox2 != null && checkBox3 != null && checkBox4 != null)
            {
                checkBox1.IsEnabled = true;
                ExpandSecondExpander();
                ExpandThirdExpander();
                ExpandFourthExpander();
                expander1.IsExpanded = true;
            }
        }
       
        /// <summary>
        /// To expand the fourth expander based on check box4 state
        /// </summary>
        private void ExpandFourthExpander()
        {
            // IsChecked.Value throws if the check box is in the indeterminate (null) state, so
            // these check boxes must stay two-state.
            if (checkBox4.IsChecked.Value == false)
                expander4.IsExpanded = false;
            else
                expander4.IsExpanded = true;
        }

        /// <summary>
        /// To expand the third expander based on check box3 state
        /// </summary>
        private void ExpandThirdExpander()
        {
            if (checkBox3.IsChecked.Value == false)
                expander3.IsExpanded = false;
            else
                expander3.IsExpanded = true;
        }                      

        /// <summary>
        /// To expand the second expander based on check box2 state
        /// </summary>
        private void ExpandSecondExpander()
        {
            if (checkBox2.IsChecked.Value == false)
                expander2.IsExpanded = false;
            else
                expander2.IsExpanded = true;
        }

        /// <summary>
        /// To expand the channel expander based on check box1 state
        /// </summary>
        private void ExpandFirstExpander()
        {
            if (checkBox1.IsChecked.Value == false)
                expander1.IsExpanded = false;
            else
                expander1.IsExpanded = true;
        }
    }
}
