/*
 * Shows live readings from an XD laser while the Z axis is aligned, and lets the operator flip the
 * sign of each reading, sync the laser at the axis home offset, and enter the reflector offset.
 * OnDispatch_Thread is the periodic entry point. After each Unload it first reloads the page setup
 * through Refresh. It then reads CMM positions, attempts laser error recovery, and pulls realtime
 * laser data into progress bars and text boxes. Every +/- button writes into the laser's
 * DirectionMap row for TestAxis, and UpdateLaserData multiplies that row into each displayed
 * value, so a flip shows on the next poll.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Vallerix.Cmm.Support.Wizzard;
using Vallerix.Cmm.Support.Toolbox.Chart;
using Vallerix.Cmm.Driver.Devices;


namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAAMeasure6Param_Z_Config : WizzContent
    {
        /// <summary>
        /// Returned by the Key property.
        /// </summary>
        public static int ClassKey = 10;
        /// <summary>
        /// Selects the DirectionMap row that every sign button flips and that UpdateLaserData
        /// reads, and the axis whose dimensions Refresh shows.
        /// </summary>
        private CAAData.CMMAxis TestAxis = CAAData.CMMAxis.ZAxis;
        /// <summary>
        /// Set by Unload and cleared by Refresh, so the page setup is reloaded on the first poll
        /// after each re-entry.
        /// </summary>
        private bool NeedsRefreshOnNextEnter = true;
        /// <summary>
        /// Buffer filled by ref on each GetData call; after a failed poll it keeps the last
        /// reading.
        /// </summary>
        private XD_LASER_REALTIME_DATA RealTimeData = new XD_LASER_REALTIME_DATA();
        private const int LASER_UPDATE_INTERVAL = 200;

        public CAAMeasure6Param_Z_Config()
        {
            InitializeComponent();

            // Hover Box for zoom
            pbErrorImage.Parent = this;
            // After reparenting, Location is measured against this control rather than panelLeft,
            // so it is shifted by 3 and 20 pixels to stay near its designed spot. Being a direct
            // child here also lets the magnified image extend past panelLeft.
            pbErrorImage.Location = new Point(pbErrorImage.Location.X + 3, pbErrorImage.Location.Y + 20);
            pbErrorImage.BringToFront();
            // The mirror offset entry is hidden for WPC-based CAA; Refresh repeats this check on
            // each re-entry.
            gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;

        }

        public override int Key
        {
            get { return ClassKey; }
        }

        public override string Title
        {
            get { return "Align Z axis"; }
        }

        public override bool OnIsVisible(Dictionary<string, string> variables)
        {
            if (CAALaserSetup.ActiveLaserDevice == LASER_DEVICE.API_XD_Laser)
                return true;
            else
                return false;
        }

        public override void OnDispatch_Thread()
        {
            if (NeedsRefreshOnNextEnter)
            {
                // Inside this class the call resolves to this class's Refresh, which reloads
                // dimensions, button states and image rather than only repainting.
                Refresh();
            }

            // Get and update cmm data via callback
            double[] raw = new double[4], comp = new double[4];
            // Both 4-element arrays are filled by ref; if the status is not OK, the position box
            // keeps its previous text.
            CMM_OP_STATUS status = CAAWizzard.CmmOp.ReadRawAndCompPosition(ref raw, ref comp);
            if (status == CMM_OP_STATUS.OK)
            {
                UpdateControllerRawPosition(raw);
                UpdateControllerCompPosition(comp);
            }

            // Recovery is attempted on every poll, before the laser data is read.
            CAALaserSetup.TryAutoRecoverOnError();

            // Get and update laser data via callback
            UpdateLaserData();
        }

        public override void Unload(bool closing)
        {
            NeedsRefreshOnNextEnter = true;
        }

        public void Refresh()
        {
            NeedsRefreshOnNextEnter = false;
            this.gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;

            SetMeasurementType(TestAxis);

            LASER_DEVICE device = CAALaserSetup.ActiveLaserDevice;

            // Refresh the probe directions.
            if (device == LASER_DEVICE.API_XD_Laser && CAALaserSetup.ApiXDLaser != null)
            {
                // The sign and sync buttons are enabled only with an available driver and a live
                // connection. If the device is not the XD laser or ApiXDLaser is null, the buttons
                // keep their current state.
                if (CAALaserSetup.ApiXDLaser.IsDriverAvailable && CAALaserSetup.ApiXDLaser.IsConnected)
                {
                    btnSyncReadings.Enabled = true;
                    btnDirLin.Enabled = true;
                    btnDirStrXX.Enabled = true;
                    btnDirStrYY.Enabled = true;
                    btnDirAngleA.Enabled = true;
                    btnDirAngleB.Enabled = true;
                    btnDirAngleC.Enabled = true;

                    this.btnClearLaserError.Enabled = true;
                    this.lblLaserError.Text = CAALaserSetup.ApiXDLaser.StatusString;
                    this.lblLaserError.Visible = true;
                }
                else
                {
                    btnDirLin.Enabled = false;
                    btnDirStrXX.Enabled = false;
                    btnDirStrYY.Enabled = false;
                    btnDirAngleA.Enabled = false;
                    btnDirAngleB.Enabled = false;
                    btnDirAngleC.Enabled = false;
                    btnSyncReadings.Enabled = false;
                    btnClearLaserError.Enabled = false;
                }
            }

            // The reference image follows machine geometry: horizontal-arm machines get the arm
            // picture, all others the portal picture.
            if (CAAWizzard.CaaData.Configuration.MachineGeometry == CAAData.CMMGeometry.HorizontalArm)
            {
                this.pbErrorImage.Image = Properties.Resources.Axes_2_Arrows_Labels_s;
            }
            else
            {
                this.pbErrorImage.Image = Properties.Resources.Portal_Direction_Labels_s;
            }
        }

        /// <summary>
        /// Copies the first and last grid coordinates and the step into the read-only boxes and the
        /// alignment fields. For example, Dimension 32 with Coordinates starting at 0 and stepping
        /// -20 gives start "0" and end "-620" (Coordinates[31]). A null Coordinates array leaves
        /// the boxes unchanged.
        /// </summary>
        private void UpdateDimensions(CAAData.CMMAxis ax)
        {
            int axis = (int)ax;

            if (axis > (-1))
            {
                if (CAAWizzard.CaaData.Axis[axis].Coordinates == null)
                    return;

                this.txtStart.Text = CAAWizzard.CaaData.Axis[axis].Coordinates[0].ToString();
                this.txtEnd.Text = CAAWizzard.CaaData.Axis[axis].Coordinates[CAAWizzard.CaaData.Axis[axis].Dimension - 1].ToString();
                this.txtStep.Text = CAAWizzard.CaaData.Axis[axis].Step.ToString();

                this.txtAlignmentStart.Text = CAAWizzard.CaaData.Axis[axis].Coordinates[0].ToString();
                this.txtAlignmentEnd.Text = CAAWizzard.CaaData.Axis[axis].Coordinates[CAAWizzard.CaaData.Axis[axis].Dimension - 1].ToString();
            }
        }

        private void UpdateControllerRawPosition(double[] coords)
        {
        }

        private void UpdateControllerCompPosition(double[] coords)
        {
            // Only the component at MovingAxis's index is shown, with the full default ToString
            // precision.
            this.txtControllerReadingComp.Text = ((double)coords[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis]).ToString(); ;
        }

        private void UpdateLaserData()
        {
            if (CAALaserSetup.ActiveLaserDevice != LASER_DEVICE.API_XD_Laser)
                return;

            // Get data from laser    // this is non-blocking
            bool success = CAALaserSetup.ApiXDLaser.GetData(ref RealTimeData);

            if (success)
            {
                // The status arrives as a floating value; it is rounded to the nearest integer
                // before the cast to the enum.
                XD_LASER_STATUS status = (XD_LASER_STATUS)System.Math.Round(RealTimeData.pLaserStatus);
                this.lblLaserError.Text = CAALaserSetup.ApiXDLaser.GetErrorString(status);

                // The intensities and readings are updated only in LASER_NORMAL. In any other
                // status they freeze at their last values while the label shows the error text.
                if (status == XD_LASER_STATUS.LASER_NORMAL)
                {
                    // The fraction is scaled to percent, truncated to int and clamped into the
                    // bar's range. For example, 0.873 gives 87, and 1.2 gives 120, which is
                    // clamped to Maximum. A negative value pins the bar at Minimum and turns its
                    // background red.
                    float d_intensity = RealTimeData.pLaserIntensity * 100; // %
                    prgSignalStrengthLinear.Value = System.Math.Max(prgSignalStrengthLinear.Minimum, System.Math.Min(prgSignalStrengthLinear.Maximum, (int)d_intensity));

                    if (d_intensity < 0)
                        prgSignalStrengthLinear.BackColor = Color.Red;
                    else
                        prgSignalStrengthLinear.BackColor = SystemColors.Control;

                    d_intensity = RealTimeData.pStraightIntensity * 100; // %
                    prgSignalStrengthStraight.Value = System.Math.Max(prgSignalStrengthStraight.Minimum, System.Math.Min(prgSignalStrengthStraight.Maximum, (int)d_intensity));

                    if (d_intensity < 0)
                        prgSignalStrengthStraight.BackColor = Color.Red;
                    else
                        prgSignalStrengthStraight.BackColor = SystemColors.Control;

                    d_intensity = RealTimeData.pAngleIntensity * 100; // %
                    prgSignalStrengthAngular.Value = System.Math.Max(prgSignalStrengthAngular.Minimum, System.Math.Min(prgSignalStrengthAngular.Maximum, (int)d_intensity));

                    if (d_intensity < 0)
                        prgSignalStrengthAngular.BackColor = Color.Red;
                    else
                        prgSignalStrengthAngular.BackColor = SystemColors.Control;

                    // Straightness is the map sign times the raw value times 1000. For example,
                    // sign -1 with pXXvalue 0.0025 shows "-2.5".
                    txtDirLin.Text = CAALaserSetup.ApiXDLaser.ProcessReading(Convert.ToDouble(RealTimeData.pLaserDistance)).ToString();
                    txtDirStrXX.Text = (((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1]) * RealTimeData.pXXvalue) * 1000).ToString();
                    txtDirStrYY.Text = (((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2]) * RealTimeData.pYYvalue) * 1000).ToString();

                    // The angle readings are multiplied only by their map sign, with no unit
                    // scaling.
                    txtDirAngleA.Text = ((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3]) * RealTimeData.pAngleA).ToString();
                    txtDirAngleB.Text = ((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4]) * RealTimeData.pAngleB).ToString();
                    txtDirAngleC.Text = ((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5]) * RealTimeData.pRoll).ToString();

                }
            }
        }

        private void SetMeasurementType(CAAData.CMMAxis ax)
        {

            // Its only step is UpdateDimensions.
            UpdateDimensions(ax);

        }

        private void btnReverse_Click(object sender, EventArgs e)
        {
            // Column 0 follows the shared IsReverse flag: it is set to -1 or +1 from that flag
            // rather than negated from its own value.
            CAALaserSetup.IsReverse = !CAALaserSetup.IsReverse;
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 0] = (CAALaserSetup.IsReverse) ? -1 : 1;
        }


        private void btnSyncReadings_Click(object sender, EventArgs e)
        {
            MessageBox.Show("CMM is going to move to zero position for synchronization!");

            //Jog cmm to zero

            CMM_OP_STATUS status = CAAWizzard.CmmOp.MakeMove(CmcModes.CNC, CAAWizzard.CaaData.MeasurementHelper.MovingAxis, true, CAAWizzard.CaaData.Axis[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis].HomeOffset, CAAWizzard.CaaData.MeasurementHelper.AlignVelocity);

            // If the move cannot be started, the error is shown and the laser is not synced.
            if (status != CMM_OP_STATUS.OK)
            {
                MessageBox.Show(CAAWizzard.CmmOp.ErrorToString(status));
                return;
            }
            // The handler first waits for motion to begin, then for it to end, so a move that has
            // not yet started is not mistaken for a finished one.
            CAAWizzard.CmmOp.WaitUntilCmmMoves(100);
            CAAWizzard.CmmOp.WaitUntilCmmStops(100);

            // A fixed five-second pause after the stop. The whole handler runs on the UI thread,
            // so the page does not respond until the sync returns.
            System.Threading.Thread.Sleep(5000);

            // The laser is synced to the same HomeOffset the CMM was just moved to.
            CAALaserSetup.SyncLaser(CAAWizzard.CaaData.Axis[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis].HomeOffset);
        }

        /// <summary>
        /// Parses each offset box on its own into MovingAxis's tool offset. A failed parse stores 0
        /// for that component and sets the result to -1, but the others are still stored. For
        /// example, X "1.5", Y "abc", Z "2" stores 1.5, 0, 2 and returns -1. Parsing uses the
        /// current culture.
        /// </summary>
        private int StoreOffsets()
        {
            double temp = 0;
            int status = 0; // O - OK
            int axis = (int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis;

            try
            {
                temp = Convert.ToDouble(this.tbMirrorOffsetX.Text);
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.X = temp;
            }
            catch (System.Exception)
            {
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.X = 0;
                status = (-1);
            }

            try
            {
                temp = Convert.ToDouble(this.tbMirrorOffsetY.Text);
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.Y = temp;
            }
            catch (System.Exception)
            {
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.Y = 0;
                status = (-1);
            }

            try
            {
                temp = Convert.ToDouble(this.tbMirrorOffsetZ.Text);
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.Z = temp;
            }
            catch (System.Exception)
            {
                CAAWizzard.CaaData.Axis[axis].Linear.ToolOffset.Z = 0;
                status = (-1);
            }

            return status;
        }

        private int FillOffsets(CAAData.CMMAxis axis)
        {
            int state = 0;
            int Axis = (int)axis;

            // Assigning Text can raise TextChanged, which pushes the offset to the controller, so
            // partial values may be sent while the three boxes are filled.
            tbMirrorOffsetX.Text = CAAWizzard.CaaData.Axis[Axis].Linear.ToolOffset.X.ToString();
            tbMirrorOffsetY.Text = CAAWizzard.CaaData.Axis[Axis].Linear.ToolOffset.Y.ToString();
            tbMirrorOffsetZ.Text = CAAWizzard.CaaData.Axis[Axis].Linear.ToolOffset.Z.ToString();

            SetCurrentToolOffsetActive();

            // Always returns 0.
            return state;
        }

        private void btnClearLaserError_Click(object sender, EventArgs e)
        {
            CAALaserSetup.ClearErrors();
        }

        private void tbMirrorOffset_TextChanged(object sender, EventArgs e)
        {
            SetCurrentToolOffsetActive();
        }

        /// <summary>
        /// All three boxes must parse, or nothing is sent. While a value is half typed, such as
        /// "-", the controller keeps its previous offset.
        /// </summary>
        private void SetCurrentToolOffsetActive()
        {
            double temp_x = 0, temp_y = 0, temp_z = 0;

            try
            {
                temp_x = Convert.ToDouble(this.tbMirrorOffsetX.Text);
                temp_y = Convert.ToDouble(this.tbMirrorOffsetY.Text);
                temp_z = Convert.ToDouble(this.tbMirrorOffsetZ.Text);
            }
            catch (System.Exception)
            {
                return;
            }

            this.TalkCmc.Controller.Communication.Device.CAASetToolOffset(new double[] { temp_x, temp_y, temp_z });
        }

        private void pbErrorImage_Click(object sender, EventArgs e)
        {
            // The designed box height. Moving the top by the difference to PreferredSize.Height
            // keeps the bottom edge fixed when switching between Zoom and AutoSize. For example, a
            // PreferredSize.Height of 227 moves the top up by 120 on magnify and back down by 120
            // on minimize.
            int sizedif = 107; //227-120 

            if (pbErrorImage.SizeMode == PictureBoxSizeMode.Zoom)
            {
                pbErrorImage.BringToFront();
                Point p = pbErrorImage.Location;
                p.Y -= (pbErrorImage.PreferredSize.Height - sizedif);
                pbErrorImage.SizeMode = PictureBoxSizeMode.AutoSize;
                pbErrorImage.Location = p;
                this.lblMagnifyErrors.Text = "Click to minimize";
            }
            else
            {
                Point p = pbErrorImage.Location;
                p.Y += (pbErrorImage.PreferredSize.Height - sizedif);
                pbErrorImage.SizeMode = PictureBoxSizeMode.Zoom;
                pbErrorImage.Location = p;
                this.lblMagnifyErrors.Text = "Click to magnify";
            }

        }

        private void btnJoystick_Click(object sender, EventArgs e)
        {
            // Switches the controller to joystick mode so the operator can jog the machine by
            // hand.
            this.TalkCmc.Mode = CmcModes.Joystick;
        }

        private void btnDirStrXX_Click(object sender, EventArgs e)
        {
            // Each +/- button negates one DirectionMap column for TestAxis: column 1 for the ZDY
            // straightness, 2 for ZDX, 3 to 5 for yaw, pitch and roll. The change appears on the
            // next poll.
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1];
        }

        private void btnDirStrYY_Click(object sender, EventArgs e)
        {
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2];
        }

        private void btnDirAngleA_Click(object sender, EventArgs e)
        {
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3];
        }

        private void btnDirAngleB_Click(object sender, EventArgs e)
        {
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4];
        }

        private void btnDirAngleC_Click(object sender, EventArgs e)
        {
            // Column 5 is the sign applied to the roll shown in txtDirAngleC.
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5];
        }
    }
}
