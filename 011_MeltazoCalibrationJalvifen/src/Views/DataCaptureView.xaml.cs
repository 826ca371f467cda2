/*
 * Keeps a data grid of calibration targets scrolled to the view model's next target index, and
 * tracks which rows are visible from the grid's scroll events. Aggregated events reload theme
 * brushes, jump to the current target on the End key, and refresh the grid and scroll to the top
 * when a test starts. A committed cell edit is checked with the column binding's single validation
 * rule, parsed, and passed to the view model's EditTarget, after which the row is committed under
 * a re-entrancy flag. The arrow keys are remapped: Up and Down move between columns and Left and
 * Right move between rows.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Interaction logic for DataCaptureView.xaml.
    /// </summary>
    public partial class DataCaptureView
    {
        /// <summary>
        /// Number of the last visible row on the data grid
        /// </summary>
        public int LastVisible { get; private set; }

        /// <summary>
        /// Number of the first visible row on the data grid
        /// </summary>
        public int FirstVisible { get; private set; }

        private readonly DataCaptureViewModel m_viewModel;
        private readonly IEventAggregator m_eventAggregator;
        private const int GridRowHeight = 29;

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        private System.Windows.Media.Brush InternalLightRowBrush;
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        private System.Windows.Media.Brush InternalDarkRowBrush;
        private const string ADD_TAG = "CUSTOM_ADD";
        /// <summary>
        /// Set while this view commits a row itself; the commit raises CellEditEnding again, and
        /// the flag makes that nested call do nothing.
        /// </summary>
        private bool isManualEditCommit;

        /// <summary>
        /// Creates a new instance of the <see cref="DataCaptureView"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public DataCaptureView(DataCaptureViewModel viewModel, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(viewModel, "viewModel");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            InitializeComponent();
            DataContext = viewModel;
            this.m_viewModel = viewModel;
            this.m_eventAggregator = eventAggregator;
            // With -1 and int.MaxValue, any index of zero or more counts as visible until the
            // first ScrollChanged reports the real range.
            FirstVisible = -1;
            LastVisible = int.MaxValue;
            viewModel.PropertyChanged += viewModel_PropertyChanged;
            ResetBrushes();
            m_eventAggregator.GetEvent<ThemeChangedEvent>().Subscribe(HandleThemeChanged);
            m_eventAggregator.GetEvent<EndKeyEvent>().Subscribe(HandleEndKey);
            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStarted);
        }

        private void HandleTestStarted(EventArgs obj)
        {
           // Refreshing regenerates the rows, so values changed before the test are shown again.
           this.m_dataGrid.Items.Refresh();
           // Resets the tracked range to match the scroll to the top below, so automatic scrolling
           // works as soon as measurements arrive.
           this.FirstVisible = 0;
           this.LastVisible = int.MaxValue;
           this.ScrollToTop();
        }

        private void HandleEndKey(EventArgs obj)
        {
            this.ScrollDataGridToCurrentIndex();
        }

        private void ScrollDataGridToCurrentIndex()
        {
            int currentIndex = this.m_viewModel.NextTargetIndex;

            // A negative next index means there is no current target, so the grid is shown from
            // the top.
            if (currentIndex < 0)
            {
                this.ScrollToTop();
                return;
            }

            // The bounds check keeps GetItemAt from being called with an index past the last row.
            if (currentIndex < this.m_dataGrid.Items.Count)
            {
                this.m_dataGrid.ScrollIntoView(this.m_dataGrid.Items.GetItemAt(currentIndex));
            }
        }

        private void HandleThemeChanged(EventArgs e)
        {
            ResetBrushes();
            // Forces a re-render so rows pick up the new theme brushes.
            InvalidateVisual();
        }

        private void ResetBrushes()
        {
            // FindResource throws if the key is missing, and the as cast gives null if the
            // resource is not a Brush.
            InternalLightRowBrush = Application.Current.FindResource("LightRowBrush") as Brush;
            InternalDarkRowBrush = Application.Current.FindResource("DarkRowBrush") as Brush;
        }

        private void viewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "NextTargetIndex")
            {
                // Automatic scrolling follows only while the last measured row is still in the
                // visible range, so a user who has scrolled elsewhere is not pulled back. For
                // example, with FirstVisible 3, LastVisible 12 and NextTargetIndex 5, the last
                // measured row is 4, which lies between 3 and 12, so row 5 is scrolled into view
                // if it exists.
                var lastMeasuredTargetIndex = m_viewModel.NextTargetIndex - 1;
                if (lastMeasuredTargetIndex >= 0 && 
                    lastMeasuredTargetIndex > FirstVisible
                    && LastVisible > 0 && lastMeasuredTargetIndex < LastVisible
                    && lastMeasuredTargetIndex + 1 < m_dataGrid.Items.Count)
                {
                    m_dataGrid.ScrollIntoView(m_dataGrid.Items.GetItemAt(lastMeasuredTargetIndex + 1));
                }
            }
        }

        private void m_dataGrid_ScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            // The offsets are cast straight to row numbers, which matches item-based scrolling;
            // for example, offset 3.0 with viewport 9.0 gives rows 3 to 12.
            FirstVisible = (int)e.VerticalOffset;
            LastVisible = (int)(e.VerticalOffset + e.ViewportHeight);
        }

        private void ScrollToTop()
        {
            // The ScrollViewer sits inside the grid's template, so it is null until the template
            // has been applied, and in that case nothing happens.
            ScrollViewer dataGridScroller = GetVisualChild<ScrollViewer>(m_dataGrid);
            if(dataGridScroller != null)
            {
                dataGridScroller.ScrollToTop();
            }    
        }

        /// <summary>
        /// Depth-first search of the visual tree that returns the first descendant of type T,
        /// checking each child before its subtree, or null if none is found.
        /// </summary>
        private static T GetVisualChild<T>(DependencyObject parent) where T : System.Windows.Media.Visual
        {
            T child = default(T);

            int numVisuals = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < numVisuals; i++)
            {
                var v = (System.Windows.Media.Visual)VisualTreeHelper.GetChild(parent, i);
                child = v as T;
                if (child == null)
                {
                    child = GetVisualChild<T>(v);
                }
                if (child != null)
                {
                    break;
                }
            }
            return child;
        }

        private void m_dataGrid_CellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            if (!this.isManualEditCommit)
            {
                this.isManualEditCommit = true;

                // Only a commit is checked and passed to the view model, but the row commit below
                // runs for every edit action.
                if (e.EditAction == DataGridEditAction.Commit)
                {
                    TextBox tb = e.EditingElement as TextBox;
                    if (tb != null)
                    {
                        // Stays NaN unless validation succeeds, and EditTarget is called only on
                        // success.
                        double validTargetValue = double.NaN;

                        if (IsEditedTargetValueValid(e, ref validTargetValue))
                        {
                            // The row container's index is the target's position in the view
                            // model.
                            m_viewModel.EditTarget(e.Row.GetIndex(), validTargetValue);
                        }
                    }
                }

                // This commit raises CellEditEnding again, and the flag set above turns that
                // nested call into a no-op.
                this.m_dataGrid.CommitEdit(DataGridEditingUnit.Row, true);
                this.isManualEditCommit = false;
            }
        }

        /// <summary>
        /// Returns false unless the column is a text column whose Binding has exactly one
        /// validation rule. That rule checks the editor's text with the current culture, and the
        /// same culture is then used to parse it, so "1,5" becomes 1.5 under a comma-decimal
        /// culture.
        /// </summary>
        private static bool IsEditedTargetValueValid(DataGridCellEditEndingEventArgs e, ref double validTargetValue)
        {
            DataGridTextColumn column = e.Column as DataGridTextColumn;
            if (column == null)
            {
                return false;
            }

            Binding binding = column.Binding as Binding;
            if (binding == null)
            {
                return false;
            }

            if (binding.ValidationRules.Count() != 1)
            {
                return false;
            }

            if (binding.ValidationRules[0].Validate(((TextBox)e.EditingElement).Text, CultureInfo.CurrentCulture).IsValid)
            {
                validTargetValue = double.Parse(((TextBox)e.EditingElement).Text, CultureInfo.CurrentCulture);
                return true;
            }

            return false;
        }

        private void EventTrigger_KeyDown(object sender, KeyEventArgs e)
        {
            // The key is assumed handled and released again below when there is no current column
            // or the key is not an arrow.
            e.Handled = true;

            if (m_dataGrid.CurrentColumn == null)
            {
                e.Handled = false;
                return;
            }

            // Down and Up move to the next or previous column in the same item, staying put at the
            // last or first column.
            if (e.Key == Key.Down)
            {
                if (m_dataGrid.CurrentColumn.DisplayIndex < m_dataGrid.Columns.Count - 1)
                {
                    var newDi = new DataGridCellInfo(m_dataGrid.CurrentItem, m_dataGrid.Columns[m_dataGrid.CurrentColumn.DisplayIndex + 1]);
                    SetSelectedCell(newDi);
                }
            }
            else if (e.Key == Key.Up)
            {
                if (m_dataGrid.CurrentColumn.DisplayIndex > 0)
                {
                    var newDi = new DataGridCellInfo(m_dataGrid.CurrentItem, m_dataGrid.Columns[m_dataGrid.CurrentColumn.DisplayIndex - 1]);
                    SetSelectedCell(newDi);
                }
            }
            else if (e.Key == Key.Left)
            {
                // IndexOf returns -1 when there is no current item, so the greater-than-zero check
                // also blocks that case.
                var itemIndex = m_dataGrid.Items.IndexOf(m_dataGrid.CurrentItem);
                if (itemIndex > 0)
                {
                    var newDi = new DataGridCellInfo(m_dataGrid.Items[itemIndex - 1], m_dataGrid.Columns[m_dataGrid.CurrentColumn.DisplayIndex]);
                    SetSelectedCell(newDi);
                }
            }
            else if (e.Key == Key.Right)
            {
                // Right moves to the next item in the same column, but only if the current item is
                // not the last one.
                if (m_dataGrid.Items.IndexOf(m_dataGrid.CurrentItem) < m_dataGrid.Items.Count - 1)
                {
                    var newDi = new DataGridCellInfo(m_dataGrid.Items[m_dataGrid.Items.IndexOf(m_dataGrid.CurrentItem) + 1], m_dataGrid.Columns[m_dataGrid.CurrentColumn.DisplayIndex]);
                    SetSelectedCell(newDi);
                }
            }
            else
            {
                e.Handled = false;
            }
        }

        private void SetSelectedCell(DataGridCellInfo info)
        {
            // Clearing first leaves exactly one selected cell, and setting CurrentCell moves
            // keyboard focus to it as well.
            m_dataGrid.SelectedCells.Clear();
            m_dataGrid.SelectedCells.Add(info);
            m_dataGrid.CurrentCell = info;
        }

        private void m_dataGrid_Loaded(object sender, RoutedEventArgs e)
        {
            // Brings the next target into view when the grid is first loaded.
            ScrollDataGridToCurrentIndex();
        }
    }
}
