/*
 * Wizard page that edits the CMM setup held in CAAWizzard.CaaData: machine geometry, the
 * primary/secondary/tertiary axis chain, the start/end/step grid for each axis, and a default tool
 * offset sent to the controller. Refresh pulls the stored data into the controls, and Unload
 * writes it back through StoreCMMSettings, with NeedsRefreshOnNextEnter linking the two so the
 * next OnDispatch_Thread reloads the page. The three axis combo boxes form a chain: slot 1
 * rebuilds slot 2, and slot 2 rebuilds slot 3. The coordinate boxes are checked by
 * ValidateDimensions on Enter or on losing focus, and UpdateElement then recomputes either the
 * step or the node count. IsBlockCoordinateTextChangedEvents and keyPressObjectFlag keep these
 * handlers from re-entering or repeating an error.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAACmmSetup : Wizzard.WizzContent
    {
        #region key & members

        /// <summary>
        /// Identifier of this page within the wizard, returned by Key.
        /// </summary>
        public static int ClassKey = 1;
        /// <summary>
        /// While true, txtCoordinates_TextChanged returns at once; it is raised around every block
        /// that validates or rewrites the coordinate boxes.
        /// </summary>
        private bool IsBlockCoordinateTextChangedEvents;
        /// <summary>
        /// Holds the text box whose Enter-key validation just failed, so its next LostFocus event
        /// is swallowed once instead of showing the same error again.
        /// </summary>
        private object keyPressObjectFlag;
        /// <summary>
        /// Set by Unload and cleared by Refresh, so OnDispatch_Thread reloads the controls only on
        /// the first entry after the page was left.
        /// </summary>
        private bool NeedsRefreshOnNextEnter = true;
        /// <summary>
        /// True only while the constructor runs UpdateAvailableGeometries, so that call does not
        /// try to detach a handler that was never attached.
        /// </summary>
        private bool first_init = true;
        #endregion

        #region c'tor

        /// <summary>
        /// Order matters: the geometry list is built before first_init is cleared, and the axis
        /// combos are filled last. UpdateAxesBasedOnMachineGeometry does nothing until the primary
        /// combo holds at least two items.
        /// </summary>
        public CAACmmSetup()
        {
            InitializeComponent();

            //force loading of geometries
            UpdateAvailableGeometries();
            first_init = false;

            // Disable DPRAM error message in GEC-32-Mode
            if (!CAAWizzard.WPCbasedCAA_Selected)
            {
                // When the controller's DPRAM buffers are disabled outside WPC mode, the red
                // warning stays visible.
                if (!TalkCmc.DPRAMBufferEnabled)
                {
                    lblDPRAMErr.Visible = true;
                }
                else
                {
                    lblDPRAMErr.Visible = false;
                }
            }
            else
            {
                // In WPC mode the DPRAM warning is always hidden.
                lblDPRAMErr.Visible = false;

            }

            //force loading of the first slot
            UpdateAxesConfiguration1();

        }

        #endregion


        #region Implementation of abstract class WizzContent

        /// <summary>
        /// Fixed at 1 through ClassKey.
        /// </summary>
        public override int Key { get { return ClassKey; } }
        public override string Title { get { return "CMM Setup"; } }

        /// <summary>
        /// Runs each time the page is dispatched; the controls are reloaded from CaaData only when
        /// NeedsRefreshOnNextEnter is set, but the homed and DPRAM warnings are re-evaluated every
        /// time.
        /// </summary>
        public override void OnDispatch_Thread()
        {
            // trigger content refresh manually after loading the wizzard
            if (NeedsRefreshOnNextEnter == true)
            {
                Refresh();
            }

            // Asks the CMM whether it is homed; the red warning is shown only when the answer is
            // false.
            bool isCmmHomed = CAAWizzard.CmmOp.IsHomed();
            if (isCmmHomed)
            {
                lblHomeWarning.Visible = false;
            }
            else
            {
                lblHomeWarning.Visible = true;
            }

            // Disable DPRAM error message in GEC-32-Mode
            if (!CAAWizzard.WPCbasedCAA_Selected)
            {
                // Same DPRAM rule as in the constructor; both early returns leave the label in its
                // final state.
                if (!TalkCmc.DPRAMBufferEnabled)
                {
                    lblDPRAMErr.Visible = true;
                    return;
                }

                lblDPRAMErr.Visible = false;
                return;
            }

            lblDPRAMErr.Visible = false;

        }

        /// <summary>
        /// Leaving the page, whether or not the wizard is closing, stores all settings and marks
        /// the page for reload; StoreDimensions may show a confirmation dialog for each axis while
        /// this runs.
        /// </summary>
        public override void Unload(bool closing)
        {
            NeedsRefreshOnNextEnter = true;
            StoreCMMSettings();
        }

        #endregion     

        #region GUI

        /// <summary>
        /// Reloads every control from CaaData. UpdateMachineGeometry applies the geometry's default
        /// axes before UpdateAxesConfiguration, so the stored axis chain wins over those defaults.
        /// </summary>
        public void Refresh()
        {
            NeedsRefreshOnNextEnter = false;

            // update gui with current data from CAA
            UpdateAvailableGeometries();
            UpdateMachineGeometry();
            UpdateAxesConfiguration();
            UpdateDimensions();
            UpdateToolOffset();
            // The tool-offset group appears only outside WPC mode and only when the experimental
            // CAA features setting is on.
            gbDefaultToolOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected && ServiceSettings.Default.CAAEnableExperimentalFeatures;       
        }

        /// <summary>
        /// Writes geometry, axis chain and the X, Y and Z grids back to CaaData, in that order.
        /// </summary>
        private void StoreCMMSettings()
        {
            StoreMachineGeometry();
            StoreAxesConfiguration();

            StoreDimensions(CAAData.CMMAxis.XAxis, txtStartX.Text, txtEndX.Text, txtStepX.Text);
            StoreDimensions(CAAData.CMMAxis.YAxis, txtStartY.Text, txtEndY.Text, txtStepY.Text);
            StoreDimensions(CAAData.CMMAxis.ZAxis, txtStartZ.Text, txtEndZ.Text, txtStepZ.Text);
        }

        /// <summary>
        /// Returns -2 when a text does not parse as a number and -1 when the step is zero.
        /// Otherwise it returns 0, whether the axis was redimensioned or the user cancelled.
        /// </summary>
        private int StoreDimensions(CAAData.CMMAxis axis,
         string sstart, string send, string sstep)
        {
            double start = 0;
            double step = 0;
            double end = 0;

            try
            {
                start = Convert.ToDouble(sstart);
                step = Convert.ToDouble(sstep);
                end = Convert.ToDouble(send);
            }
            catch
            {
                return -2;
            }
            if (step == 0)
            {
                return -1;
            }

            // fix step: it must not be larger than the absolute distance between start and end coordinate
            // turn step into a working step size
            //
            step = System.Math.Abs(step);
            // Example: start 0, end 100, step -250 gives a step of 250, which is larger than 100,
            // so the working step becomes 100.
            double absDiff = System.Math.Abs(end - start);

            if (step > absDiff)
            {
                step = absDiff;
            }

            // The user is asked before redimensioning when CaaData reports a change, or when start
            // or end differs from the first or last stored coordinate.
            bool hasChanged = CAAWizzard.CaaData.HasDimensionChanged(axis, start, end, step);
            if (CAAWizzard.CaaData.Axis[(int)axis] == null || hasChanged ||
                start != CAAWizzard.CaaData.Axis[(int)axis].Coordinates[0] ||
                end != CAAWizzard.CaaData.Axis[(int)axis].Coordinates[(CAAWizzard.CaaData.Axis[(int)axis].Dimension) - 1])
            {
                DialogResult result = DotNetPerls.BetterDialog.ShowDialog("Warning",
                        axis + " data arrays will be redimensioned.",
                    "Attention: old data will be deleted!" +
                        "\n\n" +
                        "Cancel if redimensioning is not desired and you want to preserve the old dimensions!"
                    , "OK", "Cancel", null);
                if (result == DialogResult.OK)
                {
                    // Only on OK are the coordinates rebuilt, keeping the axis's existing home
                    // offset; on Cancel the stored grid stays untouched.
                    CAAWizzard.CaaData.Axis[(int)axis].SetCoordinates(start, end, step, CAAWizzard.CaaData.Axis[(int)axis].HomeOffset, CAAWizzard.WPCbasedCAA_Selected, true);
                }
            }
            return 0;
        }

        /// <summary>
        /// Checks one axis row and shows a message box on the first failure. The node count is only
        /// tested for being an integer, and end must be strictly greater than start.
        /// </summary>
        private bool ValidateDimensions(CAAData.CMMAxis axis,
                                         string sstart, string send, string sstep, string nstep)
        {
            double start = 0;
            double step = 0;
            double end = 0;

            try
            {
                start = Convert.ToDouble(sstart);
                step = Convert.ToDouble(sstep);
                end = Convert.ToDouble(send);
                Convert.ToInt32(nstep);
            }
            catch (System.Exception)
            {
                MessageBox.Show("No valid input for " + axis, "Error");
                return false;
            }
            if (step == 0)
            {
                MessageBox.Show("Step size 0 is not allowed for " + axis, "Error");
                return false;
            }
            if (start >= end)
            {
                MessageBox.Show("End coordinate is <= start coordinate!");
                return false;
            }

            // In WPC mode the home position, taken from the controller's home offsets, must lie
            // inside the range from start to end.
            if (CAAWizzard.WPCbasedCAA_Selected)
            {
                // Cannot rely on value of CmmOp.IsHomed() here, maybe someone just opened the toolbox but did not home, yet

                double offset = 0;
                switch (axis)
                {
                    case CAAData.CMMAxis.XAxis:
                        offset = TalkCmc.Modes.Home.OffsetX;
                        break;
                    case CAAData.CMMAxis.YAxis:
                        offset = TalkCmc.Modes.Home.OffsetY;
                        break;
                    case CAAData.CMMAxis.ZAxis:
                        offset = TalkCmc.Modes.Home.OffsetZ;
                        break;
                    default:
                        break;
                }
                double homedStart = start - offset;
                double homedEnd = end - offset;
                // Example: start -50, end 400, offset 100 gives -150 and 300, so it passes; with
                // start 150 the shifted start is 50 > 0, so it fails.
                if ((homedStart > 0) || (homedEnd < 0))
                {
                    MessageBox.Show("Home position is not inside range for " + axis + "!" + System.Environment.NewLine + "Please revise the start/end coordinate.", "Error");
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Copies each axis's first coordinate, last coordinate, step and node count into the
        /// boxes, skipping any axis whose Coordinates array is null, then validates X, Y and Z in
        /// order.
        /// </summary>
        private void UpdateDimensions()
        {
            IsBlockCoordinateTextChangedEvents = true;

            // Axis indices 0, 1 and 2 are read as X, Y and Z.
            if (CAAWizzard.CaaData.Axis[0].Coordinates != null)
            {
                txtStartX.Text = CAAWizzard.CaaData.Axis[0].Coordinates[0].ToString();
                txtEndX.Text = CAAWizzard.CaaData.Axis[0].Coordinates[(CAAWizzard.CaaData.Axis[0].Dimension) - 1].ToString();
                txtStepX.Text = CAAWizzard.CaaData.Axis[0].Step.ToString();
                txtDimensionX.Text = CAAWizzard.CaaData.Axis[0].Dimension.ToString();
            }

            if (CAAWizzard.CaaData.Axis[1].Coordinates != null)
            {
                txtStartY.Text = CAAWizzard.CaaData.Axis[1].Coordinates[0].ToString();
                txtEndY.Text = CAAWizzard.CaaData.Axis[1].Coordinates[(CAAWizzard.CaaData.Axis[1].Dimension) - 1].ToString();
                txtStepY.Text = CAAWizzard.CaaData.Axis[1].Step.ToString();
                txtDimensionY.Text = CAAWizzard.CaaData.Axis[1].Dimension.ToString();
            }

            if (CAAWizzard.CaaData.Axis[2].Coordinates != null)
            {
                txtStartZ.Text = CAAWizzard.CaaData.Axis[2].Coordinates[0].ToString();
                txtEndZ.Text = CAAWizzard.CaaData.Axis[2].Coordinates[(CAAWizzard.CaaData.Axis[2].Dimension) - 1].ToString();
                txtStepZ.Text = CAAWizzard.CaaData.Axis[2].Step.ToString();
                txtDimensionZ.Text = CAAWizzard.CaaData.Axis[2].Dimension.ToString();
            }
            IsBlockCoordinateTextChangedEvents = true;
            // Validation stops at the first failing axis; the flag is cleared on every exit path
            // so later edits are handled again.
            if (!ValidateDimensions(CAAData.CMMAxis.XAxis, txtStartX.Text, txtEndX.Text, txtStepX.Text, txtDimensionX.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }
            if (!ValidateDimensions(CAAData.CMMAxis.YAxis, txtStartY.Text, txtEndY.Text, txtStepY.Text, txtDimensionY.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }
            if (!ValidateDimensions(CAAData.CMMAxis.ZAxis, txtStartZ.Text, txtEndZ.Text, txtStepZ.Text, txtDimensionZ.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }

            IsBlockCoordinateTextChangedEvents = false;
            return;
        }


        /// <summary>
        /// Fills the tool-offset boxes from the controller; a return code of 0 means success, and
        /// any other code shows 0 for all three components.
        /// </summary>
        void UpdateToolOffset()
        {
            int _ret = -1;
            double[] _offset = new double[3];
            for (int i = 0; i < 3; i++) _offset[i] = 0.0;

            // Request the tool offset from the controller
            _ret = TalkCmc.Controller.Communication.Device.CAAGetToolOffset(ref _offset);
            if (_ret == 0)
            {
                tbToolOffsetX.Text = _offset[0].ToString();
                tbToolOffsetY.Text = _offset[1].ToString();
                tbToolOffsetZ.Text = _offset[2].ToString();
            }
            else
            {
                tbToolOffsetX.Text = "0";
                tbToolOffsetY.Text = "0";
                tbToolOffsetZ.Text = "0";
            }
        }

        /// <summary>
        /// Parses the three offset boxes; if any box fails, nothing is stored or sent. Otherwise
        /// the values are written into CaaData and then pushed to the controller.
        /// </summary>
        private void btnSetToolOffset_Click(object sender, EventArgs e)
        {
            // Read the default tool offset
            double _offsetX = 0.0;
            double _offsetY = 0.0;
            double _offsetZ = 0.0;

            try
            {
                _offsetX = Convert.ToDouble(tbToolOffsetX.Text);
                _offsetY = Convert.ToDouble(tbToolOffsetY.Text);
                _offsetZ = Convert.ToDouble(tbToolOffsetZ.Text);
            }
            catch (System.Exception)
            {
                MessageBox.Show("No valid input for tool offset", "Error");
                return;
            }

            // Store the default tool offset locally
            CAAWizzard.CaaData.Configuration.DefaultToolOffset[0] = _offsetX;
            CAAWizzard.CaaData.Configuration.DefaultToolOffset[1] = _offsetY;
            CAAWizzard.CaaData.Configuration.DefaultToolOffset[2] = _offsetZ;

            // Set the tool offset at the controller
            TalkCmc.Controller.Communication.Device.CAASetToolOffset(new double[] { _offsetX, _offsetY, _offsetZ });
        }

        private void btnHome_Click(object sender, EventArgs e)
        {
            TalkCmc.Mode = CmcModes.Home;
        }

        /// <summary>
        /// Shows the Euclidean length of the offset vector, for example (3, 4, 0) gives 5; if any
        /// box does not parse, it shows "n/a".
        /// </summary>
        private void tbToolOffset_TextChanged(object sender, EventArgs e)
        {
            double _offsetX = 0.0;
            double _offsetY = 0.0;
            double _offsetZ = 0.0;

            try
            {
                _offsetX = Convert.ToDouble(tbToolOffsetX.Text);
                _offsetY = Convert.ToDouble(tbToolOffsetY.Text);
                _offsetZ = Convert.ToDouble(tbToolOffsetZ.Text);
            }
            catch (System.Exception)
            {
                txtToolOffsetLength.Text = "n/a";
                return;
            }


            txtToolOffsetLength.Text = System.Math.Sqrt(_offsetX * _offsetX
                + _offsetY * _offsetY + _offsetZ * _offsetZ).ToString();
        }

        private void CAACmmSetup_MouseLeave(object sender, EventArgs e)
        {          
            Point mousePosition = Control.MousePosition;

            // Translate screen location to coordinates in composite volume group box
            mousePosition.X -= gbCompVolume.Location.X;
            mousePosition.Y -= gbCompVolume.Location.Y;

            gbCompVolume.ClientRectangle.Contains(PointToClient(mousePosition));
        }


        /// <summary>
        /// The primary list is always X, Y, Z, so index 2 is Z. Resetting to 1 (Y) changes the
        /// selection again and re-raises this handler before UpdateAxesConfiguration2 runs below.
        /// </summary>
        private void cbCMMPrimaryAxis_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Error Compensation currently does not support primary axis Z
            if (cbCMMPrimaryAxis.SelectedIndex == 2)
            {
                MessageBox.Show("Error compensation currently does not support configurations with Z as primary axis!", "Warning");
                cbCMMPrimaryAxis.SelectedIndex = 1;
            }

            UpdateAxesConfiguration2();
        }

        /// <summary>
        /// With Y primary the secondary list is X, Z, so index 1 is Z and the chain would be Y-Z-X;
        /// the selection falls back to X.
        /// </summary>
        private void cbCMMSecondaryAxis_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Error Compensation currently does not support secondary/tertiary axis Y/Z
            if (cbCMMPrimaryAxis.SelectedIndex == 1 && cbCMMSecondaryAxis.SelectedIndex == 1)
            {
                MessageBox.Show("Error compensation currently does not support the configuration chain Y-Z-X!", "Warning");
                cbCMMSecondaryAxis.SelectedIndex = 0;
            }

            UpdateAxesConfiguration3();
        }

        /// <summary>
        /// Fills slot 1 with X, Y and Z and selects Y. Changing the index may already fire the
        /// primary handler, and the explicit call below makes sure slots 2 and 3 are filled in any
        /// case.
        /// </summary>
        void UpdateAxesConfiguration1()
        {
            List<CMMGeometryEntry> items_slot_1 = new List<CMMGeometryEntry>();
            items_slot_1.Add(new CMMGeometryEntry { Name = "X", Value = CAAData.CMMAxis.XAxis });
            items_slot_1.Add(new CMMGeometryEntry { Name = "Y", Value = CAAData.CMMAxis.YAxis });
            items_slot_1.Add(new CMMGeometryEntry { Name = "Z", Value = CAAData.CMMAxis.ZAxis });

            cbCMMPrimaryAxis.DataSource = items_slot_1;
            cbCMMPrimaryAxis.DisplayMember = "Name";
            cbCMMPrimaryAxis.DropDownStyle = ComboBoxStyle.DropDownList;
            cbCMMPrimaryAxis.SelectedIndex = 1;

            UpdateAxesConfiguration2();
        }

        /// <summary>
        /// Slot 2 lists the two axes other than the primary one, in X, Y, Z order, is enabled, and
        /// always starts on its first entry.
        /// </summary>
        void UpdateAxesConfiguration2()
        {
            List<CMMGeometryEntry> items_slot_2 = new List<CMMGeometryEntry>();

            switch (cbCMMPrimaryAxis.SelectedIndex)
            {
                case 0:
                    items_slot_2.Add(new CMMGeometryEntry { Name = "Y", Value = CAAData.CMMAxis.YAxis });
                    items_slot_2.Add(new CMMGeometryEntry { Name = "Z", Value = CAAData.CMMAxis.ZAxis });
                    break;
                case 1:
                    items_slot_2.Add(new CMMGeometryEntry { Name = "X", Value = CAAData.CMMAxis.XAxis });
                    items_slot_2.Add(new CMMGeometryEntry { Name = "Z", Value = CAAData.CMMAxis.ZAxis });
                    break;
                case 2:
                    items_slot_2.Add(new CMMGeometryEntry { Name = "X", Value = CAAData.CMMAxis.XAxis });
                    items_slot_2.Add(new CMMGeometryEntry { Name = "Y", Value = CAAData.CMMAxis.YAxis });
                    break;
            }

            cbCMMSecondaryAxis.DataSource = items_slot_2;
            cbCMMSecondaryAxis.DisplayMember = "Name";
            cbCMMSecondaryAxis.DropDownStyle = ComboBoxStyle.DropDownList;
            cbCMMSecondaryAxis.Enabled = true;

            switch (cbCMMPrimaryAxis.SelectedIndex)
            {
                case 0:
                    cbCMMSecondaryAxis.SelectedIndex = 0;
                    break;
                case 1:
                    cbCMMSecondaryAxis.SelectedIndex = 0;
                    break;
                case 2:
                    cbCMMSecondaryAxis.SelectedIndex = 0;
                    break;
            }

            UpdateAxesConfiguration3();
        }

        /// <summary>
        /// Slot 3 gets the single axis left over by the first two, for example Y primary with X
        /// secondary leaves Z. The slot is never enabled here.
        /// </summary>
        void UpdateAxesConfiguration3()
        {
            List<CMMGeometryEntry> items_slot_3 = new List<CMMGeometryEntry>();

            switch (cbCMMPrimaryAxis.SelectedIndex)
            {
                case 0:
                    switch (((CMMGeometryEntry)cbCMMSecondaryAxis.SelectedItem).Name)
                    {
                        case "Y":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "Z", Value = CAAData.CMMAxis.ZAxis });
                            break;
                        case "Z":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "Y", Value = CAAData.CMMAxis.YAxis });
                            break;
                    }
                    break;
                case 1:
                    switch (((CMMGeometryEntry)cbCMMSecondaryAxis.SelectedItem).Name)
                    {
                        case "X":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "Z", Value = CAAData.CMMAxis.ZAxis });
                            break;
                        case "Z":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "X", Value = CAAData.CMMAxis.XAxis });
                            break;
                    }
                    break;
                case 2:
                    switch (((CMMGeometryEntry)cbCMMSecondaryAxis.SelectedItem).Name)
                    {
                        case "X":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "Y", Value = CAAData.CMMAxis.YAxis });
                            break;
                        case "Y":
                            items_slot_3.Add(new CMMGeometryEntry { Name = "X", Value = CAAData.CMMAxis.XAxis });
                            break;
                    }
                    break;
            }

            cbCMMTertiaryAxis.DataSource = items_slot_3;
            cbCMMTertiaryAxis.DisplayMember = "Name";
            cbCMMTertiaryAxis.DropDownStyle = ComboBoxStyle.DropDownList;
        }

        #region Machine Geometry

        /// <summary>
        /// A user change of geometry is stored at once, and the picture and default axis chain
        /// follow. The wizard is then told so it can recheck which later pages are visible.
        /// </summary>
        private void cbCMMGeometry_SelectedIndexChanged(object sender, EventArgs e)
        {

            StoreMachineGeometry();

            // Change Machine and Axes Configuration according to selected geometry
            UpdateImage();
            UpdateAxesBasedOnMachineGeometry(true);

            // changing  machine setup might have influenced whether the following wizzard
            // should be visible or not
            Dispatch_VisibleConditionVariableValueChanged(this, null, null);
        }

        /// <summary>
        /// this method has to be called after changing the machine geometry to update the axis configuration
        /// </summary>
        private void UpdateAxesBasedOnMachineGeometry(bool show_message)
        {
            // Before UpdateAxesConfiguration1 has filled the primary combo, there is nothing to
            // reconfigure.
            if (cbCMMPrimaryAxis.Items.Count < 2)
            {
                // gui not configured yet, so do not touch it
                return;
            }
            switch (cbCMMGeometry.SelectedIndex)
            {
                default:
                    break;
                // Bridge default: Y primary and X secondary, which leaves Z tertiary.
                case 0: // portal
                    cbCMMPrimaryAxis.SelectedIndex = 1; // y
                    cbCMMSecondaryAxis.SelectedIndex = 0; // x
                    if (show_message)
                    {
                        MessageBox.Show("Selected Bridge CMM.\nAxes configuration was changed according to default settings.");
                    }
                    break;
                // Horizontal arm default: X primary, then index 1 of the list Y, Z, which is Z,
                // leaving Y tertiary.
                case 1: // horizontal arm
                    cbCMMPrimaryAxis.SelectedIndex = 0;// x
                    cbCMMSecondaryAxis.SelectedIndex = 1;// z
                    if (show_message)
                    {
                        MessageBox.Show("Selected Horizontal Arm CMM.\nAxes configuration was changed according to default settings.");
                    }
                    break;
            }

        }



        /// <summary>
        /// Rebuilds the geometry list with the selection handler detached, so replacing the
        /// DataSource and setting the index neither stores a geometry nor shows a message box.
        /// </summary>
        void UpdateAvailableGeometries()
        {
            if (!first_init)
            {
                cbCMMGeometry.SelectedIndexChanged -= cbCMMGeometry_SelectedIndexChanged;
            }

            List<CMMGeometryEntry> geometries = new List<CMMGeometryEntry>();
            geometries.Add(new CMMGeometryEntry { Name = "Bridge CMM" });
            // Reads as WPC selected, or (CaaHA_Unlocked true and experimental features on). The
            // second entry is offered only in those cases.
            if (CAAWizzard.WPCbasedCAA_Selected ||
                (CAAWizzard.CaaHA_Unlocked) && ServiceSettings.Default.CAAEnableExperimentalFeatures)
            {
                geometries.Add(new CMMGeometryEntry { Name = "Horizontal arm CMM (beta)" });
            }
            cbCMMGeometry.DataSource = geometries;
            cbCMMGeometry.DisplayMember = "Name";
            cbCMMGeometry.DropDownStyle = ComboBoxStyle.DropDownList;

            // Update selection according to setting
            if ((int)CAAWizzard.CaaData.Configuration.MachineGeometry < geometries.Count)
            {
                cbCMMGeometry.SelectedIndex = (int)CAAWizzard.CaaData.Configuration.MachineGeometry;
            }
            else
            {
                cbCMMGeometry.SelectedIndex = 0;
            }

            // Reattached here in every case, including the first run from the constructor, which
            // is where the handler first gets connected.
            cbCMMGeometry.SelectedIndexChanged += cbCMMGeometry_SelectedIndexChanged;
        }

        /// <summary>
        /// Selects the stored geometry without triggering the change handler, then applies the
        /// picture and that geometry's default axes without a message.
        /// </summary>
        void UpdateMachineGeometry()
        {
            cbCMMGeometry.SelectedIndexChanged -= cbCMMGeometry_SelectedIndexChanged;
            if ((int)CAAWizzard.CaaData.Configuration.MachineGeometry < cbCMMGeometry.Items.Count)
            {
                cbCMMGeometry.SelectedIndex = (int)CAAWizzard.CaaData.Configuration.MachineGeometry;
            }
            else
            {
                cbCMMGeometry.SelectedIndex = 0;
            }
            // The combo is only ever enabled here, never disabled.
            if (CAAWizzard.CaaHA_Unlocked || CAAWizzard.WPCbasedCAA_Selected)
            {
                cbCMMGeometry.Enabled = true;
            }
            cbCMMGeometry.SelectedIndexChanged += cbCMMGeometry_SelectedIndexChanged;

            UpdateImage();
            UpdateAxesBasedOnMachineGeometry(false);
        }

        /// <summary>
        /// Picks the picture by casting the selected index to CAAData.CMMGeometry: direction images
        /// in WPC mode, rotation images otherwise. Any other value leaves the current image.
        /// </summary>
        void UpdateImage()
        {
            // Update image of CMM and display of axes geometry
            if (CAAWizzard.WPCbasedCAA_Selected)
            {
                switch ((CAAData.CMMGeometry)cbCMMGeometry.SelectedIndex)
                {
                    default:
                        break;
                    case CAAData.CMMGeometry.Portal:
                        pictureBox1.Image = Properties.Resources.Portal_Direction_Labels_s;
                        break;
                    case CAAData.CMMGeometry.HorizontalArm:
                        pictureBox1.Image = Properties.Resources.Axes_2_Arrows_Labels_s;
                        break;

                }
            }
            else
            {
                switch ((CAAData.CMMGeometry)cbCMMGeometry.SelectedIndex)
                {

                    default:
                        break;
                    case CAAData.CMMGeometry.Portal:
                        pictureBox1.Image = Properties.Resources.Portal_Rotation_Labels_s;
                        break;
                    case CAAData.CMMGeometry.HorizontalArm:
                        pictureBox1.Image = Properties.Resources.Axes_2_Rotation_Labels_s;
                        break;

                }
            }
        }

        /// <summary>
        /// The combo index is cast directly, so the list order must match the CAAData.CMMGeometry
        /// values.
        /// </summary>
        void StoreMachineGeometry()
        {
            CAAWizzard.CaaData.Configuration.MachineGeometry = (CAAData.CMMGeometry)cbCMMGeometry.SelectedIndex;
        }

        #endregion

        #region Axes Configuration


        /// <summary>
        /// Selecting the primary index rebuilds the secondary list through its handler. The loop
        /// then picks the entry whose axis matches the stored secondary, and if none matches, the
        /// default from UpdateAxesConfiguration2 stays.
        /// </summary>
        void UpdateAxesConfiguration()
        {
            cbCMMPrimaryAxis.SelectedIndex = (int)CAAWizzard.CaaData.PrimaryAxis;

            foreach (var item in cbCMMSecondaryAxis.Items)
            {
                if ((int)((CMMGeometryEntry)item).Value == (int)CAAWizzard.CaaData.SecondaryAxis)
                {
                    cbCMMSecondaryAxis.SelectedItem = item;
                }
            }
        }

        /// <summary>
        /// Reads the selected entries' axis values, not the combo indexes, for the secondary and
        /// tertiary slots.
        /// </summary>
        void StoreAxesConfiguration()
        {
            CAAWizzard.CaaData.PrimaryAxis = (CAAData.CMMPrimaryAxis)cbCMMPrimaryAxis.SelectedIndex;
            CAAWizzard.CaaData.SecondaryAxis = (CAAData.CMMSecondaryAxis)((CMMGeometryEntry)cbCMMSecondaryAxis.SelectedItem).Value;
            CAAWizzard.CaaData.TertiaryAxis = (CAAData.CMMTertiaryAxis)((CMMGeometryEntry)cbCMMTertiaryAxis.SelectedItem).Value;
        }

        #endregion

        #region Dimensions

        /// <summary>
        /// Wired to LostFocus, not TextChanged, on all coordinate and node-count boxes. The
        /// recalculation in UpdateElement runs only after all three axes pass validation.
        /// </summary>
        private void txtCoordinates_TextChanged(object sender, EventArgs e)
        {
            if (IsBlockCoordinateTextChangedEvents)
            {
                return;
            }
            // Consumes the marker left by a failed Enter on the same box, so the error is not
            // reported twice.
            if (keyPressObjectFlag != null && keyPressObjectFlag.Equals(sender))
            {
                keyPressObjectFlag = null;
                return;
            }

            IsBlockCoordinateTextChangedEvents = true;

            if (!ValidateDimensions(CAAData.CMMAxis.XAxis, txtStartX.Text, txtEndX.Text, txtStepX.Text, txtDimensionX.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }
            if (!ValidateDimensions(CAAData.CMMAxis.YAxis, txtStartY.Text, txtEndY.Text, txtStepY.Text, txtDimensionY.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }
            if (!ValidateDimensions(CAAData.CMMAxis.ZAxis, txtStartZ.Text, txtEndZ.Text, txtStepZ.Text, txtDimensionZ.Text))
            {
                IsBlockCoordinateTextChangedEvents = false;
                return;
            }

            IsBlockCoordinateTextChangedEvents = false;

            UpdateElement(sender);
        }

        /// <summary>
        /// Only Enter acts, and only the axis row that owns the sending box is validated. A failure
        /// marks the sender for txtCoordinates_TextChanged and skips the recalculation.
        /// </summary>
        private void txtNode_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                if (sender.Equals(txtStartX) || sender.Equals(txtEndX)
                    || sender.Equals(txtStepX) || sender.Equals(txtDimensionX))
                {
                    IsBlockCoordinateTextChangedEvents = true;
                    if (!ValidateDimensions(CAAData.CMMAxis.XAxis, txtStartX.Text, txtEndX.Text, txtStepX.Text, txtDimensionX.Text))
                    {
                        IsBlockCoordinateTextChangedEvents = false;
                        keyPressObjectFlag = sender;
                        return;
                    }
                    IsBlockCoordinateTextChangedEvents = false;

                }
                if (sender.Equals(txtStartY) || sender.Equals(txtEndY)
                    || sender.Equals(txtStepY) || sender.Equals(txtDimensionY))
                {
                    IsBlockCoordinateTextChangedEvents = true;
                    if (!ValidateDimensions(CAAData.CMMAxis.YAxis, txtStartY.Text, txtEndY.Text, txtStepY.Text, txtDimensionY.Text))
                    {
                        IsBlockCoordinateTextChangedEvents = false;
                        keyPressObjectFlag = sender;
                        return;
                    }
                    IsBlockCoordinateTextChangedEvents = false;

                }
                if (sender.Equals(txtStartZ) || sender.Equals(txtEndZ)
                    || sender.Equals(txtStepZ) || sender.Equals(txtDimensionZ))
                {
                    IsBlockCoordinateTextChangedEvents = true;
                    if (!ValidateDimensions(CAAData.CMMAxis.ZAxis, txtStartZ.Text, txtEndZ.Text, txtStepZ.Text, txtDimensionZ.Text))
                    {
                        IsBlockCoordinateTextChangedEvents = false;
                        keyPressObjectFlag = sender;
                        return;
                    }
                    IsBlockCoordinateTextChangedEvents = false;
                }
                UpdateElement(sender);
            }
        }

        /// <summary>
        /// A changed node count gives a new step, and CalculateStep may adjust the count by ref,
        /// which is written back. A changed start, end or step gives a new node count. The blocking
        /// flag stays set while the boxes are rewritten.
        /// </summary>
        private void UpdateElement(object sender)
        {
            IsBlockCoordinateTextChangedEvents = true;

            // Automatically update number of points if other settings have been changed
            if (sender.Equals(txtDimensionX))
            {
                Int32 numberOfNodes = Convert.ToInt32(txtDimensionX.Text);
                txtStepX.Text = CAAData.CalculateStep(Convert.ToDouble(txtStartX.Text),
                    Convert.ToDouble(txtEndX.Text), ref numberOfNodes, CAAWizzard.WPCbasedCAA_Selected).ToString();
                // Set number of nodes in case user input corresponds to a noninteger step size
                txtDimensionX.Text = numberOfNodes.ToString();
            }
            if (sender.Equals(txtDimensionY))
            {
                Int32 numberOfNodes = Convert.ToInt32(txtDimensionY.Text);
                txtStepY.Text = CAAData.CalculateStep(Convert.ToDouble(txtStartY.Text),
                    Convert.ToDouble(txtEndY.Text), ref numberOfNodes, CAAWizzard.WPCbasedCAA_Selected).ToString();
                // Set number of nodes in case user input corresponds to a noninteger step size
                txtDimensionY.Text = numberOfNodes.ToString();
            }
            if (sender.Equals(txtDimensionZ))
            {
                Int32 numberOfNodes = Convert.ToInt32(txtDimensionZ.Text);
                txtStepZ.Text = CAAData.CalculateStep(Convert.ToDouble(txtStartZ.Text),
                    Convert.ToDouble(txtEndZ.Text), ref numberOfNodes, CAAWizzard.WPCbasedCAA_Selected).ToString();
                // Set number of nodes in case user input corresponds to a noninteger step size
                txtDimensionZ.Text = numberOfNodes.ToString();
            }

            // Automatically update number of nodes if step size to get an integer number of nodes
            if (sender.Equals(txtStepX) || sender.Equals(txtStartX) || sender.Equals(txtEndX))
            {
                txtDimensionX.Text = CAAData.CalculateNodes(Convert.ToDouble(txtStartX.Text), Convert.ToDouble(txtEndX.Text), Convert.ToDouble(txtStepX.Text), CAAWizzard.WPCbasedCAA_Selected).ToString();
            }
            if (sender.Equals(txtStepY) || sender.Equals(txtStartY) || sender.Equals(txtEndY))
            {
                txtDimensionY.Text = CAAData.CalculateNodes(Convert.ToDouble(txtStartY.Text), Convert.ToDouble(txtEndY.Text), Convert.ToDouble(txtStepY.Text), CAAWizzard.WPCbasedCAA_Selected).ToString();
            }
            if (sender.Equals(txtStepZ) || sender.Equals(txtStartZ) || sender.Equals(txtEndZ))
            {
                txtDimensionZ.Text = CAAData.CalculateNodes(Convert.ToDouble(txtStartZ.Text), Convert.ToDouble(txtEndZ.Text), Convert.ToDouble(txtStepZ.Text), CAAWizzard.WPCbasedCAA_Selected).ToString();
            }

            IsBlockCoordinateTextChangedEvents = false;
        }

        #endregion

        #endregion
    }
}
