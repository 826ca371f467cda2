/*
 * Shows a list of targets given in metres, converted to the locale length unit for editing. On
 * accept it writes them back, in metres, into an internal list that Targets exposes. The dialog is
 * its own DataContext, so bindings reach DisplayTargets, Targets and TargetUnit. While it is open,
 * the main window is dimmed with an opacity mask. The mask is applied in the constructor and
 * removed in the Closing handler, so it clears whether the dialog is accepted, cancelled or closed
 * another way. In the grid, a Tab key-up is turned into a Return key-down raised on the grid.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Annotations;
using Meltazo.Calibration.Jalvifen.ViewModels;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    //Code for the dialog that allows axis targets to be viewed.
    public partial class ViewTargetsDialog
    {
        /// <summary>
        /// This is read once at construction, so the same window gets the mask and later has it
        /// cleared.
        /// </summary>
        readonly Window m_mainWindow = Application.Current.MainWindow;
        readonly IUnitService m_unitService;
        readonly IUnit m_targetUnit;
        /// <summary>
        /// A list copy of the incoming sequence. It is replaced in place only on Accept, so after
        /// Cancel it still holds the original values.
        /// </summary>
        readonly List<double> m_targets;


        SmartCollection<DisplayableTarget> m_displayTargets;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public ViewTargetsDialog(IUnitService unitService, IEnumerable<double> targets, int resolution)
        {
            Guard.ArgumentNotNull(targets, "targets");
            Guard.ArgumentNotNull(unitService, "unitService");

            // The incoming target values are read as metres.
            IUnit targetUnit = unitService.FindUnit("metres", "UT_LENGTH", "Target");
            InitializeComponent();

            // The display unit comes from the locale. TargetUnit exposes its symbol, and each
            // displayed value is converted to it.
            m_targetUnit = unitService.FindLocaleUnit("UT_LENGTH", "Target");

            m_unitService = unitService;
            m_targets = targets.ToList();
            DataContext = this;

            var displayTargets = new List<DisplayableTarget>();
            DisplayTargets = new SmartCollection<DisplayableTarget>();

            // This gives each target its position. For example, three targets get indices 0, 1 and
            // 2 in input order.
            int targetCount = 0;
            foreach (var target in targets)
            {
                displayTargets.Add(new DisplayableTarget(new DisplayableMeasurement(
                    new Measurement(target, targetUnit, resolution).ToUnit(m_targetUnit)), targetCount++));
            }
            // The items are built in a plain list first, then added to the bound collection in one
            // AddRange call.
            DisplayTargets.AddRange(displayTargets);

            ApplyEffect(m_mainWindow);
            Closing += ViewTargetsDialog_Closing;
        }

        void ViewTargetsDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            ClearEffect(m_mainWindow);
        }

        void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // DragMove lets the borderless dialog be moved by dragging its content with the left
            // mouse button.
            DragMove();
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public SmartCollection<DisplayableTarget> DisplayTargets
        {
            set { m_displayTargets = value; }
            get { return m_displayTargets; }
        }

        public IEnumerable<double> Targets
        {
            get { return m_targets; }
        }

        public string TargetUnit
        {
            get { return m_targetUnit.Symbol; }
        }

        void Window_Loaded([NotNull] object sender, [NotNull] RoutedEventArgs e)
        {
            m_targetsListBox.Items.Refresh();
        }

        void BtnAccept_Click([NotNull] object sender, [NotNull] RoutedEventArgs e)
        {
            // The targets are rebuilt in display order from the edited items, so any edits made in
            // the grid become the new Targets.
            m_targets.Clear();
            foreach (DisplayableTarget target in DisplayTargets)
            {
                m_targets.Add(ConvertFromCurrentUnits(target));
            }

            DialogResult = true;
            Close();
        }

        double ConvertFromCurrentUnits([NotNull] DisplayableTarget t)
        {
            // The value is always converted back to metres, whatever locale unit it was shown in.
            var unit = m_unitService.FindUnit("metres", "UT_LENGTH");
            return t.Target.Value.ToUnit(unit)
                .Quantity;
        }

        void BtnCancel_Click([NotNull] object sender,[NotNull] RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        static void ApplyEffect([NotNull] Window win)
        {
            // A white brush at 0.5 opacity used as a mask makes the whole main window half
            // transparent.
            var brush = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White) { Opacity = 0.5 };
            win.OpacityMask = brush;
        }

        static void ClearEffect([NotNull] Window win)
        {
            // A null mask restores full opacity.
            win.OpacityMask = null;
        }

        void m_targetsListBox_KeyUp(object sender, KeyEventArgs e)
        {
            // Only the Tab key is handled, and every other key passes through untouched.
            if (e.Key != Key.Tab) return;
            var listBoxLeft = sender as System.Windows.Controls.DataGrid;

            var keyEventArgs = new KeyEventArgs(System.Windows.Input.InputManager.Current.PrimaryKeyboardDevice,
                PresentationSource.FromDependencyObject(listBoxLeft), Environment.ProcessorCount, Key.Return)
            { RoutedEvent = KeyDownEvent };
            // The synthesized Return key-down is raised only when the sender is a DataGrid.
            if (listBoxLeft != null) listBoxLeft.RaiseEvent(keyEventArgs);
        }

        void BtnRandomize_Click(object sender, RoutedEventArgs e)
        {
        }
    }
}
