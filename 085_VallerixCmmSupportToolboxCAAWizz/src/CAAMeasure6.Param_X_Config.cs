/*
 * Runs the wizard page that aligns the X axis with an XD laser: it shows the CMM's compensated
 * position and live laser readings, lets the user flip the sign of each laser channel, pushes
 * reflector offsets to the controller and syncs the laser at the axis home offset. OnIsVisible
 * keeps the page only while the active laser is API_XD_Laser. OnDispatch_Thread first runs Refresh
 * if the page was unloaded, then reads the CMM position, tries laser error recovery and redraws
 * the laser values. The shared state is NeedsRefreshOnNextEnter, the fixed TestAxis, and the
 * DirectionMap rows held by CAALaserSetup.ApiXDLaser, which the sign buttons change and
 * UpdateLaserData reads.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;

using Vallerix.Cmm.Support.Wizzard;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAAMeasure6Param_X_Config : WizzContent
    {
        #region Fields (5)

        /// <summary>
        /// Returned by Key as this page's key.
        /// </summary>
        public static int ClassKey = 6;

        private const int LASER_UPDATE_INTERVAL = 200;

        /// <summary>
        /// Reused buffer that GetData fills by reference on each update; its fields are read only
        /// when GetData returns true.
        /// </summary>
        private XD_LASER_REALTIME_DATA RealTimeData = new XD_LASER_REALTIME_DATA();

        /// <summary>
        /// Starts true so the first dispatch runs Refresh; Unload sets it again and Refresh clears
        /// it, so each re-entry refreshes once.
        /// </summary>
        private bool NeedsRefreshOnNextEnter = true;

        /// <summary>
        /// Fixed to E_X and used as the row into DirectionMap and for the dimensions shown; the
        /// position box uses MeasurementHelper.MovingAxis instead.
        /// </summary>
        private CAAData.CMMAxis TestAxis = CAAData.CMMAxis.E_X;
        #endregion Fields

        #region Constructors (1)

        public CAAMeasure6Param_X_Config()
            : base()
        {
            InitializeComponent();
            // Reparents the picture from panelLeft to the page itself so a magnified image is not
            // clipped by the 165-pixel-wide panel.
            pbErrorImage.Parent = this;
            // The shift of (3, 20) roughly matches panelLeft's own location of (3, 18), so the
            // image keeps about its designer place after leaving the panel.
            pbErrorImage.Location = new System.Drawing.Point(pbErrorImage.Location.X + 3, pbErrorImage.Location.Y + 20);
            pbErrorImage.BringToFront();

            // The reflector offset box is hidden when WPC-based CAA is selected; Refresh repeats
            // this check.
            gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;               
        }

        #endregion Constructors

        #region Properties (2)

        public override int Key
        {
            get { return ClassKey; }
        }

        public override string Title
        {
            get { return "Align X axis"; }
        }

        #endregion Properties

        #region Methods (23)

        // Public Methods (4) 

        public override bool OnIsVisible(Dictionary<string, string> variables)
        {
            // Determine, based on current laser selection, whether or not we need this page
            if (CAALaserSetup.ActiveLaserDevice == LASER_DEVICE.API_XD_Laser)
                return true;

            // We don't need it, thus skip this page
            return false;
        }

        /// <summary>
        /// Order matters: Refresh runs before anything reads TestAxis-based data, and error
        /// recovery runs before the laser values are fetched.
        /// </summary>
        public override void OnDispatch_Thread()
        {
            if (NeedsRefreshOnNextEnter)
                Refresh();

            // Four slots each; the compensated array is later indexed by MovingAxis, so that axis
            // value must be below 4.
            double[] rCoords = new double[4];
            double[] cCoords = new double[4];
            CMM_OP_STATUS result = CAAWizzard.CmmOp.ReadRawAndCompPosition(ref rCoords, ref cCoords);
            // On a failed read the position text keeps its last value.
            if (result == CMM_OP_STATUS.OK)
            {
                UpdateControllerRawPosition(rCoords);
                UpdateControllerCompPosition(cCoords);
            }

            CAALaserSetup.TryAutoRecoverOnError();

            UpdateLaserData();
        }

        public override void Unload(bool closing)
        {
            NeedsRefreshOnNextEnter = true;
        }

        

        // Public Methods

        public void Refresh()
        {
            // Cleared first so later dispatches skip Refresh until Unload sets the flag again.
            NeedsRefreshOnNextEnter = false;

            gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;

            SetMeasurementType(TestAxis);

            LASER_DEVICE laser = CAALaserSetup.ActiveLaserDevice;

            // If the laser is not XD or has no object, the button states stay as they were.
            if ((laser == LASER_DEVICE.API_XD_Laser) && (CAALaserSetup.ApiXDLaser != null))
            {
                if (CAALaserSetup.ApiXDLaser.IsDriverAvailable && CAALaserSetup.ApiXDLaser.IsConnected)
                {
                    btnSyncReadings.Enabled = true;
                    btnDirLin.Enabled = true;
                    btnDirStrXX.Enabled = true;
                    btnDirStrYY.Enabled = true;
                    btnDirAngleA.Enabled = true;
                    btnDirAngleB.Enabled = true;
                    btnDirAngleC.Enabled = true;
                    btnClearLaserError.Enabled = true;

                    lblLaserError.Text = CAALaserSetup.ApiXDLaser.StatusString;
                    // The status label is shown only in the connected case; when disconnected its
                    // visibility is left unchanged.
                    lblLaserError.Visible = true;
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

            // Horizontal-arm machines get the arm image and return early; every other geometry
            // gets the portal image.
            if (CAAWizzard.CaaData.Configuration.MachineGeometry == CAAData.CMMGeometry.HorizontalArm)
            {
                pbErrorImage.Image = Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Axes_2_Arrows_Labels_s;
                return;
            }

            pbErrorImage.Image = Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Portal_Direction_Labels_s;
        }

        // Private Methods

        private void UpdateDimensions(CAAData.CMMAxis ax)
        {
            // A negative axis value or missing coordinates leaves the text boxes as they were.
            int axi = (int) ax;
            if (axi <= -1)
                return;

            if (CAAWizzard.CaaData.Axis[axi].Coordinates == null)
                return; // Exit on missing data


            txtStart.Text = CAAWizzard.CaaData.Axis[axi].Coordinates[0].ToString();
            // The last point is Coordinates[Dimension - 1]; for example, with 32 points from 0 to
            // -620 at step 20, Start shows 0 and End shows -620.
            txtEnd.Text = CAAWizzard.CaaData.Axis[axi].Coordinates[CAAWizzard.CaaData.Axis[axi].Dimension - 1].ToString();
            txtStep.Text = CAAWizzard.CaaData.Axis[axi].Step.ToString();

            // Update all page data from settings based on measurement type        
            txtAlignmentStart.Text = CAAWizzard.CaaData.Axis[axi].Coordinates[0].ToString();
            txtAlignmentEnd.Text = CAAWizzard.CaaData.Axis[axi].Coordinates[CAAWizzard.CaaData.Axis[axi].Dimension - 1].ToString();
        }

        private void UpdateControllerRawPosition(double[] coords)
        {
            // Not displayed here
        }


        private void UpdateControllerCompPosition(double[] coords)
        {
            // Shows only the component of the moving axis, from the compensated array.
            txtControllerReadingComp.Text = coords[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis].ToString();
        }


        // XD ONLY
        private void UpdateLaserData()
        {
            if (CAALaserSetup.ActiveLaserDevice != LASER_DEVICE.API_XD_Laser)
                return;

            // GetData fills RealTimeData; when it returns false nothing on the page changes.
            bool ok = CAALaserSetup.ApiXDLaser.GetData(ref RealTimeData);
            if (ok)
            {
                // The status arrives as a number and is rounded to the nearest enum value.
                XD_LASER_STATUS s = (XD_LASER_STATUS) System.Math.Round((double) RealTimeData.pLaserStatus);
                lblLaserError.Text = CAALaserSetup.ApiXDLaser.GetErrorString(s);
                // Bars and readings update only in LASER_NORMAL; in any other status they keep
                // their last values while the label shows the error text.
                if (s == XD_LASER_STATUS.LASER_NORMAL)
                {
                    // Intensity is scaled by 100, truncated by the int cast and clamped to the bar
                    // range; 0.756 gives 75, while -0.2 gives -20, which is clamped to Minimum and
                    // turns the bar red.
                    double x = RealTimeData.pLaserIntensity * 100;
                    prgSignalStrengthLinear.Value = System.Math.Max(prgSignalStrengthLinear.Minimum, System.Math.Min(prgSignalStrengthLinear.Maximum, (int)x));
                    if (x < 0)
                        prgSignalStrengthLinear.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthLinear.BackColor = System.Drawing.SystemColors.Control;

                    x = RealTimeData.pStraightIntensity * 100;
                    prgSignalStrengthStraight.Value = System.Math.Max(prgSignalStrengthStraight.Minimum, System.Math.Min(prgSignalStrengthStraight.Maximum, (int)x));
                    if (x < 0)
                        prgSignalStrengthStraight.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthStraight.BackColor = System.Drawing.SystemColors.Control;

                    x = RealTimeData.pAngleIntensity * 100;
                    prgSignalStrengthAngular.Value = System.Math.Max(prgSignalStrengthAngular.Minimum, System.Math.Min(prgSignalStrengthAngular.Maximum, (int)x));
                    if (x < 0)
                        prgSignalStrengthAngular.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthAngular.BackColor = System.Drawing.SystemColors.Control;

                    // Linear goes through ProcessReading; straightness is the DirectionMap sign
                    // times the value times 1000, and angles are sign times value without scaling.
                    // Column 0 is written by btnReverse_Click and not read here.
                    txtDirLin.Text = (CAALaserSetup.ApiXDLaser.ProcessReading(Convert.ToDouble(RealTimeData.pLaserDistance))).ToString();
                    txtDirStrXX.Text = ((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1] * RealTimeData.pXXvalue) * 1000).ToString();
                    txtDirStrYY.Text = ((CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2] * RealTimeData.pYYvalue) * 1000).ToString();                    
                    txtDirAngleA.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3] * RealTimeData.pAngleA).ToString();
                    txtDirAngleB.Text = ( CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4] *  RealTimeData.pAngleB).ToString();
                    txtDirAngleC.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5] * RealTimeData.pRoll).ToString();
                }
            }
        }

        private void SetMeasurementType(CAAData.CMMAxis ax)
        {
            UpdateDimensions(ax);
        }

        private void btnReverse_Click(object sender, EventArgs e)
        {
            // Column 0 is set from the flag, not negated, so it always matches IsReverse.
            CAALaserSetup.IsReverse = !CAALaserSetup.IsReverse;
            // Have to adjust the sign for the current measurement direction.
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 0] = CAALaserSetup.IsReverse ? -1 : 1;
        }

        private void btnSyncReadings_Click(object sender, EventArgs e)
        {
            // Sync laser from CMM indication
            MessageBox.Show("CMM is going to move to zero position for synchronization!");

            CMM_OP_STATUS result;
            
            // Moves the moving axis in CNC mode to its HomeOffset at the align velocity.
            result = CAAWizzard.CmmOp.MakeMove(Vallerix.Cmm.Driver.Devices.CmcModes.CNC,
                                               CAAWizzard.CaaData.MeasurementHelper.MovingAxis,
                                               true,
                                               CAAWizzard.CaaData.Axis[(int) CAAWizzard.CaaData.MeasurementHelper.MovingAxis].HomeOffset,
                                               CAAWizzard.CaaData.MeasurementHelper.AlignVelocity);
            if (result != CMM_OP_STATUS.OK)
            {
                // On a failed move the error is shown and the laser is not synced.
                MessageBox.Show(CAAWizzard.CmmOp.ErrorToString(result));
                return;
            }

            // Waits for motion to start before waiting for it to stop, so the stop check does not
            // pass before the move begins.
            CAAWizzard.CmmOp.WaitUntilCmmMoves(100);

            CAAWizzard.CmmOp.WaitUntilCmmStops(100);

            // Waits a fixed 5000 ms after stopping, then syncs the laser to the same HomeOffset
            // the CMM was sent to.
            System.Threading.Thread.Sleep(5000);
            CAALaserSetup.SyncLaser(CAAWizzard.CaaData.Axis[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis].HomeOffset);
        }

        /// <summary>
        /// Each of X, Y and Z is parsed on its own; bad text stores 0 for that part and makes the
        /// result -1. For example "1.5", "abc", "2" stores 1.5, 0, 2 and returns -1.
        /// </summary>
        private int StoreOffsets()
        {
            double dOffset = 0;
            int result = 0; // OK
            // Offsets are stored on the moving axis, not on TestAxis.
            int iLaserNum = (int) CAAWizzard.CaaData.MeasurementHelper.MovingAxis;
            
            try
            {
                dOffset = Convert.ToDouble(tbMirrorOffsetX.Text);
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.X = dOffset;
            }
            catch (System.Exception e)
            {
                // Set reasonable default for incorrectly entered value => 0 offset
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.X = 0;
                result = -1;
            }

            try
            {
                dOffset = Convert.ToDouble(tbMirrorOffsetY.Text);
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.Y = dOffset;
            }
            catch (System.Exception e)
            {
                // Set reasonable default for incorrectly entered value => 0 offset
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.Y = 0;
                result = -1;
            }

            try
            {
                dOffset = Convert.ToDouble(tbMirrorOffsetZ.Text);
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.Z = dOffset;
            }
            catch (System.Exception e)
            {
                // Set reasonable default for incorrectly entered value => 0 offset
                CAAWizzard.CaaData.Axis[iLaserNum].Linear.ToolOffset.Z = 0;
                result = -1;
            }

            return result;
        }

        /// <summary>
        /// Copies the stored offsets of the given axis into the boxes and always returns 0.
        /// </summary>
        private int FillOffsets(CAAData.CMMAxis axis)
        {
            int result = 0; // OK
            int iAxisNum = (int)axis;

            // Each assignment raises TextChanged, which sends the offsets; the call below sends
            // them once more with all three set.
            tbMirrorOffsetX.Text = CAAWizzard.CaaData.Axis[iAxisNum].Linear.ToolOffset.X.ToString();
            tbMirrorOffsetY.Text = CAAWizzard.CaaData.Axis[iAxisNum].Linear.ToolOffset.Y.ToString();
            tbMirrorOffsetZ.Text = CAAWizzard.CaaData.Axis[iAxisNum].Linear.ToolOffset.Z.ToString();

            SetCurrentToolOffsetActive(); 

            return result;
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
        /// Sends the three boxes as one tool offset in X, Y, Z order; if any box fails to parse
        /// nothing is sent, so the controller keeps its previous offset.
        /// </summary>
        private void SetCurrentToolOffsetActive()
        {
            double dOffsetX = 0;
            double dOffsetY = 0;
            double dOffsetZ = 0;

            try
            {
                dOffsetX = Convert.ToDouble(tbMirrorOffsetX.Text);
                dOffsetY = Convert.ToDouble(tbMirrorOffsetY.Text);
                dOffsetZ = Convert.ToDouble(tbMirrorOffsetZ.Text);
            }
            catch (System.Exception)
            {
                return;
            }

            TalkCmc.Controller.Communication.Device.CAASetToolOffset(new double[] { dOffsetX, dOffsetY, dOffsetZ });
        }

        private void pbErrorImage_Click(object sender, EventArgs e)
        {
            // Matches the designer height of the picture box.
            const int MIN_HEIGHT = 107;
            if (pbErrorImage.SizeMode == PictureBoxSizeMode.Zoom)
            {
                pbErrorImage.BringToFront();
                System.Drawing.Point p = pbErrorImage.Location;
                // Switching to AutoSize shows the image at full size; moving up by the extra
                // height keeps the bottom edge in place.
                p.Y -= pbErrorImage.PreferredSize.Height - MIN_HEIGHT;
                pbErrorImage.SizeMode = PictureBoxSizeMode.AutoSize;
                pbErrorImage.Location = p;
                lblMagnifyErrors.Text = "Click to minimize";
            }
            else
            {
                System.Drawing.Point p = pbErrorImage.Location;
                // Moves back down by the same amount, so the two clicks cancel as long as the
                // image is unchanged.
                p.Y += pbErrorImage.PreferredSize.Height - MIN_HEIGHT;
                pbErrorImage.SizeMode = PictureBoxSizeMode.Zoom;
                pbErrorImage.Location = p;
                lblMagnifyErrors.Text = "Click to magnify";
            }
        }

        private void btnJoystick_Click(object sender, EventArgs e)
        {
            // Switches the controller to Stepping mode.
            TalkCmc.Mode = Vallerix.Cmm.Driver.Devices.CmcModes.Stepping;
        }

        /// <summary>
        /// Each sign button negates one DirectionMap column for TestAxis; the change shows on the
        /// next UpdateLaserData.
        /// </summary>
        private void btnDirStrXX_Click(object sender, EventArgs e)
        {
            // Flip sign
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1];
        }
        private void btnDirStrYY_Click(object sender, EventArgs e)
        {
            // Flip sign
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2];
        }
        private void btnDirAngleA_Click(object sender, EventArgs e)
        {
            // Flip sign
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3];
        }
        private void btnDirAngleB_Click(object sender, EventArgs e)
        {
            // Flip sign
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4];
        }
        private void btnDirAngleC_Click(object sender, EventArgs e)
        {
            // Flip sign
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5];
        }

        #endregion Methods

    }
}
