/*
 * Wizard page for aligning the XD laser along the Y axis. It shows the configured start, end and
 * step range, the compensated CMM position, three intensity bars and six live readings: linear,
 * two straightness values and three angles. OnDispatch_Thread is the periodic tick. It calls
 * Refresh once after each entry, which NeedsRefreshOnNextEnter controls. It then reads the CMM
 * position, tries laser error recovery and pulls real-time laser data. The +/- buttons change sign
 * entries in the laser's DirectionMap row for TestAxis, and UpdateLaserData multiplies those signs
 * into the displayed values. Editing the mirror offset boxes pushes the offset to the controller
 * right away.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;

using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Wizzard;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAAMeasure6Param_Y_Config : WizzContent
    {       

        /// <summary>
        /// Returned by Key, so the wizard can identify this page.
        /// </summary>
        public static int ClassKey = 8;
		private const int LASER_UPDATE_INTERVAL = 200;

        /// <summary>
        /// Fixed to Y. It selects the row of DirectionMap used by every sign button and reading,
        /// and the axis whose range Refresh loads.
        /// </summary>
        private CAAData.CMMAxis TestAxis = CAAData.CMMAxis.YAxis;
        /// <summary>
        /// Starts true and is set true again by Unload, so the first dispatch tick after entering
        /// the page runs Refresh exactly once.
        /// </summary>
        private bool NeedsRefreshOnNextEnter = true;
        /// <summary>
        /// Buffer filled by reference on each successful GetData call; it holds the latest laser
        /// sample between ticks.
        /// </summary>
        private XD_LASER_REALTIME_DATA RealTimeData;

        public CAAMeasure6Param_Y_Config()
        {
            InitializeComponent();

            // Reparenting from panelLeft to this control changes the coordinate origin, so the
            // location is shifted by 3 and 20 pixels to compensate. BringToFront lets the
            // magnified image overlap the group boxes.
            pbErrorImage.Parent = this;
            Point newPoint = new Point(pbErrorImage.Location.X + 3, pbErrorImage.Location.Y + 20);
            pbErrorImage.Location = newPoint;
            pbErrorImage.BringToFront();

            // Refresh repeats this check, so a change of the WPC setting takes effect on the next
            // entry.
            gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;
        }
        
        
        public override int Key
        {
            get { return ClassKey; }
        }

        public override string Title
        {
            get { return "Align Y axis"; }
        }

        public override bool OnIsVisible(Dictionary<string, string> variables)
        {
            // The page is offered only when the XD laser is the active device.
            if (CAALaserSetup.ActiveLaserDevice == LASER_DEVICE.API_XD_Laser)
                return true;
            else
                return false;
        }
        
        public override void OnDispatch_Thread()
        {
            // Runs before the position read, so the range and button states are current on the
            // first tick after entering.
            if(NeedsRefreshOnNextEnter)
                Refresh();

            // Update displayed CMM coordinates
            double[] rawcoords = new double[4];
            // Both arrays are indexed by axis number; UpdateControllerCompPosition reads the entry
            // for MovingAxis.
            double[] comp_coords = new double[4];

            // On any status other than OK the position box keeps its previous text.
            if (CMM_OP_STATUS.OK == CAAWizzard.CmmOp.ReadRawAndCompPosition(ref rawcoords, ref comp_coords))
            {
                UpdateControllerRawPosition(rawcoords);
                UpdateControllerCompPosition(comp_coords);
            }

            // Recovery is attempted on every tick before new data is read.
            CAALaserSetup.TryAutoRecoverOnError();
            UpdateLaserData();
        }

        public override void Unload(bool closing)
        {
            this.NeedsRefreshOnNextEnter = true;
        }

        public void Refresh() 
        {
            // Cleared first so that later ticks skip Refresh until Unload sets the flag again.
            NeedsRefreshOnNextEnter = false;

            gbMirrorOffset.Visible = !CAAWizzard.WPCbasedCAA_Selected;
                      
            SetMeasurementType( TestAxis );

            // Refresh Status
            LASER_DEVICE tt = CAALaserSetup.ActiveLaserDevice;

            // Button states change only for the XD laser with a non-null driver object; otherwise
            // they stay as they were, starting from the designer defaults.
            if (tt == LASER_DEVICE.API_XD_Laser )
            {
                if ( CAALaserSetup.ApiXDLaser != null )
                {
                    if ( CAALaserSetup.ApiXDLaser.IsDriverAvailable && CAALaserSetup.ApiXDLaser.IsConnected )
                    {
                            // All eight laser buttons are enabled, and the driver's status text is
                            // shown.
                            btnSyncReadings.Enabled = true;
                            btnDirLin.Enabled = true;
                            btnDirStrXX.Enabled = true;
                            btnDirStrYY.Enabled = true;
                            btnDirAngleA.Enabled = true;
                            btnDirAngleB.Enabled = true;
                            btnDirAngleC.Enabled = true;
                            btnClearLaserError.Enabled = true;
                            lblLaserError.Text = CAALaserSetup.ApiXDLaser.StatusString;
                            lblLaserError.Visible = true;
                    }
                    else
                    {
                        // The else branch leaves lblLaserError as it was and does not hide it.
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
            }


            // The helper picture matches the machine geometry: one image for a horizontal arm, the
            // portal image for every other geometry.
            if (CAAWizzard.CaaData.Configuration.MachineGeometry == CAAData.CMMGeometry.HorizontalArm)
                pbErrorImage.Image = Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Axes_2_Arrows_Labels_s;
            else
                pbErrorImage.Image = Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Portal_Direction_Labels_s;
        }

        /*****************************************************************************
         *****************************************************************************
         * Updates the Start/Stop positions according to given axis
         *****************************************************************************/
        private void UpdateDimensions( CAAData.CMMAxis ax )
        {
            // The enum value is used directly as an index into CaaData.Axis; the check below skips
            // negative values.
            int AxisIndex = (int)ax;

            // Positions
            if ( AxisIndex > -1 )
            {
                // When an axis has no coordinate list yet, all text boxes keep their designer
                // defaults (0, -620 and 20).
                if ( CAAWizzard.CaaData.Axis[ AxisIndex ].Coordinates == null )
                        return;

                txtStart.Text = CAAWizzard.CaaData.Axis[ AxisIndex ].Coordinates[ 0 ].ToString();
                // The last point is at index Dimension - 1; for example, Dimension 32 gives
                // Coordinates[31].
                txtEnd.Text = CAAWizzard.CaaData.Axis[ AxisIndex ].Coordinates[ CAAWizzard.CaaData.Axis[ AxisIndex ].Dimension - 1 ].ToString();
                txtStep.Text = CAAWizzard.CaaData.Axis[ AxisIndex ].Step.ToString();

                // The alignment range repeats the measurement range, from the first point to the
                // last.
                txtAlignmentStart.Text = CAAWizzard.CaaData.Axis[ AxisIndex ].Coordinates[ 0 ].ToString();
                txtAlignmentEnd.Text = CAAWizzard.CaaData.Axis[ AxisIndex ].Coordinates[ CAAWizzard.CaaData.Axis[ AxisIndex ].Dimension - 1 ].ToString();
            }
        }

        private void UpdateControllerRawPosition(double[] coords)
        {           
        }


        private void UpdateControllerCompPosition( double[] coords )
        {            
            // Indexed by MovingAxis, not by TestAxis, so it shows whatever axis the measurement
            // helper reports.
            txtControllerReadingComp.Text = coords[ (int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis ].ToString();
        }

        private void UpdateLaserData()
        {
            if(CAALaserSetup.ActiveLaserDevice != LASER_DEVICE.API_XD_Laser)
                return;

            if(CAALaserSetup.ApiXDLaser.GetData(ref RealTimeData))
            {
                // The status arrives as a number; it is rounded to the nearest integer before the
                // enum cast, so 0.9999 becomes 1.
                XD_LASER_STATUS errorCode = (XD_LASER_STATUS)(int)System.Math.Round((double)RealTimeData.pLaserStatus);
                // The status text updates on every successful read. The bars and values update
                // only in the LASER_NORMAL state; in any other state they keep their last values.
                lblLaserError.Text = CAALaserSetup.ApiXDLaser.GetErrorString(errorCode);

                if(errorCode == XD_LASER_STATUS.LASER_NORMAL)
                {                    
                    // Linear intensity
                    double magnitude = (Double)RealTimeData.pLaserIntensity * 100.0f;
                    // Intensity is scaled by 100 and clamped to the bar range. For example, 0.873
                    // gives 87, 1.2 gives 120 and is clamped to Maximum, and a negative value sets
                    // the bar to Minimum and turns it red.
                    prgSignalStrengthLinear.Value = System.Math.Max( prgSignalStrengthLinear.Minimum, System.Math.Min( prgSignalStrengthLinear.Maximum, (int)magnitude ) );
                    if ( magnitude < 0 )
                        prgSignalStrengthLinear.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthLinear.BackColor = System.Drawing.SystemColors.Control;

                    // X-Axis straight intensity
                    magnitude = (Double)RealTimeData.pStraightIntensity * 100.0f;
                    prgSignalStrengthStraight.Value = System.Math.Max( prgSignalStrengthStraight.Minimum, System.Math.Min( prgSignalStrengthStraight.Maximum, (int)magnitude ) );
                    if ( magnitude < 0 )
                        prgSignalStrengthStraight.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthStraight.BackColor = System.Drawing.SystemColors.Control;

                    // Y-Axis angular intensity
                    magnitude = (Double)RealTimeData.pAngleIntensity * 100.0f;
                    prgSignalStrengthAngular.Value = System.Math.Max( prgSignalStrengthAngular.Minimum, System.Math.Min( prgSignalStrengthAngular.Maximum, (int)magnitude ) );
                    if ( magnitude < 0 )
                        prgSignalStrengthAngular.BackColor = System.Drawing.Color.Red;
                    else
                        prgSignalStrengthAngular.BackColor = System.Drawing.SystemColors.Control;

                    // Distance 
                    txtDirLin.Text = CAALaserSetup.ApiXDLaser.ProcessReading(Convert.ToDouble(RealTimeData.pLaserDistance)).ToString();
                    // Columns 1 to 5 of the TestAxis row hold the signs for XX straightness, YY
                    // straightness and angles A, B and C. Both straightness values are also
                    // multiplied by 1000 before display.
                    txtDirStrXX.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 1] * RealTimeData.pXXvalue * 1000f).ToString();
                    txtDirStrYY.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 2] * RealTimeData.pYYvalue * 1000f).ToString();
                    // Angle readings are multiplied only by their sign, without scaling.
                    txtDirAngleA.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 3] * RealTimeData.pAngleA).ToString();
                    txtDirAngleB.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 4] * RealTimeData.pAngleB).ToString();
                    txtDirAngleC.Text = (CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5] * RealTimeData.pRoll).ToString();  
                }
            }            
        }

        private void SetMeasurementType( CAAData.CMMAxis ax )
        {            
            // Values
            UpdateDimensions( ax );
        }


        /// <summary>
        /// Toggles the shared reverse flag and writes column 0 of the direction row.
        /// </summary>
        private void btnReverse_Click( object sender, EventArgs e )
        {
            CAALaserSetup.IsReverse = !CAALaserSetup.IsReverse;
            // Column 0 is assigned from the flag rather than negated, so it always matches
            // IsReverse: -1 when reversed, +1 otherwise.
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 0] = CAALaserSetup.IsReverse ? -1 : 1;
        }


        private void btnSyncReadings_Click( object sender, EventArgs e )
        {
            // The dialog only informs the user; closing it does not cancel the move.
            MessageBox.Show( "CMM is going to move to zero position for synchronization!" );


            // Moves MovingAxis in CNC mode to that axis's HomeOffset at AlignVelocity.
            CMM_OP_STATUS Stat = CAAWizzard.CmmOp.MakeMove( CmcModes.CNC, CAAWizzard.CaaData.MeasurementHelper.MovingAxis, true, 
                                                CAAWizzard.CaaData.Axis[(int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis].HomeOffset, 
                                                CAAWizzard.CaaData.MeasurementHelper.AlignVelocity );

            // A failed move shows the error text, and the laser is not synchronised.
            if ( Stat != CMM_OP_STATUS.OK )
            {
                MessageBox.Show( CAAWizzard.CmmOp.ErrorToString( Stat ) );
                return;
            }

            // Waits first for motion to start, then for it to stop, so the sync is not taken while
            // the machine is still at its old position.
            CAAWizzard.CmmOp.WaitUntilCmmMoves(100);
            CAAWizzard.CmmOp.WaitUntilCmmStops(100);

            // A 5-second pause after the stop before the laser is synchronised to HomeOffset.
            Thread.Sleep( 5000 );
            CAALaserSetup.SyncLaser( CAAWizzard.CaaData.Axis[ (int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis ].HomeOffset );
        }

        /// <summary>
        /// Each offset is parsed separately. A box that fails to parse stores 0.0 and sets the
        /// return value to -1, and the other boxes are still stored.
        /// </summary>
        private int StoreOffsets()
        {
            double Temp = 0.0;           
            int ret = 0;
            int ax = (int)CAAWizzard.CaaData.MeasurementHelper.MovingAxis;
            try
            {
                Temp = System.Convert.ToDouble( tbMirrorOffsetX.Text );
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.X = Temp;
            }
            catch ( System.Exception )
            {
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.X = 0.0;
                ret = -1;
            }

            try
            {
                Temp = Convert.ToDouble( tbMirrorOffsetY.Text );
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Y = Temp;
            }
            catch ( System.Exception )
            {
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Y = 0.0;
                ret = -1;
            }

            try
            {
                Temp = Convert.ToDouble( tbMirrorOffsetZ.Text );
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Z = Temp;
            }
            catch ( System.Exception )
            {
                CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Z = 0.0;
                ret = -1;
            }

           
            return ret;
        }


        /// <summary>
        /// Copies the stored offsets of the given axis into the boxes. Each Text change also fires
        /// tbMirrorOffset_TextChanged, so the controller can receive the offset several times.
        /// Always returns 0.
        /// </summary>
        private int FillOffsets( CAAData.CMMAxis axis )
        {
            int ret = 0;
            int ax = (int)axis;
        
            tbMirrorOffsetX.Text = CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.X.ToString(); 
            tbMirrorOffsetY.Text = CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Y.ToString();
            tbMirrorOffsetZ.Text = CAAWizzard.CaaData.Axis[ ax ].Linear.ToolOffset.Z.ToString();
            SetCurrentToolOffsetActive();

            return ret;
        }

        private void btnClearLaserError_Click( object sender, EventArgs e )
        {          
            CAALaserSetup.ClearErrors();            
        }      

        private void tbMirrorOffset_TextChanged( object sender, EventArgs e )
        {
            SetCurrentToolOffsetActive();
        }

        /// <summary>
        /// All three boxes must parse. If any fails, for example an empty box during editing,
        /// nothing is sent and the controller keeps its previous offset.
        /// </summary>
        private void SetCurrentToolOffsetActive()
        {
            double OffX = 0.0;
            double OffY = 0.0;
            double OffZ = 0.0;
            try
            {
                OffX = Convert.ToDouble( tbMirrorOffsetX.Text );
                OffY = Convert.ToDouble( tbMirrorOffsetY.Text );
                OffZ = Convert.ToDouble( tbMirrorOffsetZ.Text );
            }
            catch ( System.Exception )
            {
                return;
            }

            TalkCmc.Controller.Communication.Device.CAASetToolOffset(new double[] {  OffX, OffY, OffZ  });
        }

        private void pbErrorImage_Click( object sender, EventArgs e )
        {
            // Matches the picture box height from the designer in Zoom mode.
            int MagnifiedHeight = 107;

            if ( pbErrorImage.SizeMode == PictureBoxSizeMode.Zoom )
            {
                pbErrorImage.BringToFront();
                Point Loc = pbErrorImage.Location;
                // When magnifying, the top edge moves up by the natural height minus 107, so the
                // bottom edge stays in place. For example, a preferred height of 400 moves it up
                // 293 pixels; minimising reverses this.
                Loc.Y -= pbErrorImage.PreferredSize.Height - MagnifiedHeight; // map from origo until max size
                pbErrorImage.SizeMode = PictureBoxSizeMode.AutoSize;
                pbErrorImage.Location = Loc;
                lblMagnifyErrors.Text = "Click to minimize";
            }
            else
            {
                Point Loc = pbErrorImage.Location;           
                Loc.Y += pbErrorImage.PreferredSize.Height - MagnifiedHeight;                              
                pbErrorImage.SizeMode = PictureBoxSizeMode.Zoom;
                pbErrorImage.Location = Loc;
                lblMagnifyErrors.Text = "Click to magnify";
            }
        }

        private void btnJoystick_Click( object sender, EventArgs e )
        {
            // Switches the controller to joystick mode so the operator can jog the machine by
            // hand.
            TalkCmc.Mode = CmcModes.Joystick;              
        }

        private void btnDirStrXX_Click(object sender, EventArgs e)
        {
            // Each click flips the sign of the XX straightness reading in the Y-axis row.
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
            CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5] = -CAALaserSetup.ApiXDLaser.DirectionMap[(int)TestAxis, 5];
        }
    }
}
