using System;
using System.Diagnostics;
using System.Threading;
using System.Globalization;
using System.Reflection;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{

    public class WPC_PH : IPH
    {
        // PHC10 driver constants
        private const short PHC10_WAIT_ROTATION_COMPLETE = 10000;
        private const short PHC10_DELAY_CALLBACK = 25;
        private const string PHC10_GET_STATUS = "S";
        private const string PHC10_UPDATE = "U";
        private const string AB_SETTING_PCKT = "V";

        // Local variables
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 100000;
        private bool m_rotInProgress;
        private Thread m_tmrOnTarget;
        private Thread m_tmrRotTimeout;
        private static readonly string XON;
        private static readonly string XOFF;
        private bool disposedValue = false;

        // Event handlers
        public event Action<CMM_ABORT_STATUS> o_Aborted;
        public event Action<PH_ERROR> o_PHEndRotation;
        public event Action<PH_STATUS> o_PHStatus;
        public event d_Cmc_ProbeHead_Send o_PH_Send;

        // WPC Constructor
        public WPC_PH()
        {
            // Init local variables
            m_rotInProgress = false;
        }

        static WPC_PH()
        {
            // XON (17) and XOFF (19) are flow-control characters. Send treats a reply made of only
            // one of them as a rejected command.
            char xon = (char)17;
            XON = xon.ToString();
            char xoff = (char)19;
            XOFF = xoff.ToString();
        }

        #region  IDisposable Support 


        public void Dispose()
        {
            // The flag makes a second Dispose do nothing, so the end of session, which joins
            // threads, runs only once.
            if (!disposedValue)
            {
                i_EndSession();
            }
            disposedValue = true;
        }

        #endregion

        private void trace(bool value, string method, string error)
        {
            // Inform about downtime
            Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, method + ": " + error);
        }


        #region "Interface functions"

        public void i_Start()
        {
            // Nothing by the moment.
            return;
        }

        public void i_Stop()
        {
            // Nothing by the moment.
            return;
        }

        public RETURN_CODE i_StartSession()
        {
            // Intialize base driver
            if (!phc10_Initialize())
                return RETURN_CODE.hwindividual;

            return RETURN_CODE.success;
        }

        public RETURN_CODE i_EndSession()
        {
            // Terminate base driver
            if (!phc10_Terminate())
                return RETURN_CODE.hwindividual;

            return RETURN_CODE.success;
        }

        public RETURN_CODE i_Abort()
        {
            // Abort calling callback.
            if (o_Aborted != null)
                o_Aborted(CMM_ABORT_STATUS.roundtrip);

            return RETURN_CODE.success;
        }

        public RETURN_CODE i_Reset()
        {
            if (m_rotInProgress == true)
                return RETURN_CODE.devicebusy;

            // Reset probe head
            return phc10_Reset();
        }

        public RETURN_CODE i_GetMode(ref PH_MODE phMode)
        {
            if (m_rotInProgress == true)
                return RETURN_CODE.devicebusy;

            // Look for control mode
            return phc10_GetMode(ref phMode);
        }

        public RETURN_CODE i_GetError(ref PH_ERROR phERR)
        {
            if (m_rotInProgress == true)
                return RETURN_CODE.devicebusy;

            // Look for a probe head error
            return phc10_GetError(ref phERR);
        }

        public RETURN_CODE i_Rotate(ref PH_POSITION phRot)
        {
            int aux;
            PH_POSITION rot;
            rot = new PH_POSITION();

            // Exit if still rotating
            if (m_rotInProgress == true)
                return RETURN_CODE.devicebusy;

            // Check argument (range and increment of 7.5)
            if (phRot.A < 0 | phRot.A > 105)
                return RETURN_CODE.badargument;
            // The angle must be a whole multiple of 7.5, checked by truncating the quotient and
            // multiplying back: 45 gives 6 and 6*7.5 = 45 (accepted), 46 gives 6 and 45 != 46
            // (rejected). Multiples of 7.5 are exact in floating point, so the equality test is
            // reliable for valid input.
            aux = (int)(phRot.A / 7.5);
            if (aux * 7.5 != phRot.A)
                return RETURN_CODE.badargument;

            // Check argument (range and increment of 7.5)
            if (phRot.B < -180 | phRot.B > 180)
                return RETURN_CODE.badargument;
            // Truncation works toward zero, so negative angles pass the same way: -37.5 gives -5
            // and -5*7.5 = -37.5 (accepted), -40 gives -5 and -37.5 != -40 (rejected).
            aux = (int)(phRot.B / 7.5);
            if (aux * 7.5 != phRot.B)
                return RETURN_CODE.badargument;

            // Look for actual position
            RETURN_CODE err = phc10_GetActualPosition(ref rot);

            // The busy flag is set before any command is sent, so every other interface call
            // returns devicebusy until the on-target thread, the timeout thread or Send clears it.
            m_rotInProgress = true;
            // No null check here, unlike o_Aborted: a subscriber to o_PHStatus must exist before a
            // rotation is requested.
            o_PHStatus(new PH_STATUS() { IsRotationInProgress = true });

            if (err == RETURN_CODE.success)
            {
                // If requested position is same as actual one
                // set the event quickly and return
                if (rot.A == phRot.A && rot.B == phRot.B)
                {
                    // Fire the PHEndRotation event
                    JoinThread(ref m_tmrOnTarget);
                    // When the head is already at the target, completion is still reported on a
                    // separate thread, so callers see the same asynchronous end-of-rotation event
                    // as for a real move.
                    m_tmrOnTarget = new Thread(Start_tmrOnTarget);
                    m_tmrOnTarget.Start();
                    return RETURN_CODE.success;
                }

                // From this point the busy flag stays set; the end of rotation is reported through
                // o_PHEndRotation, not through this return value.
                return phc10_Rotate(ref phRot);
            }
            else
            {
                // Reset probe head and try again
                err = phc10_Reset();
                if (err != RETURN_CODE.success)
                    return err;
                JoinThread(ref m_tmrRotTimeout);
                m_rotInProgress = true;
                return phc10_Rotate(ref phRot);
            }
        }

        public RETURN_CODE i_GetActualPosition(ref PH_POSITION phRot)
        {
            if (m_rotInProgress == true)
                return RETURN_CODE.devicebusy;

            // Look for actual position
            return phc10_GetActualPosition(ref phRot);
        }

        #endregion


        #region "WPC driven functions (not required by interface)"


        //------------------------------------------------------------------------------
        // phc10_Initialize
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Clears driver cache.
        //
        // <ARGUMENTS>
        //    none.
        //
        // <RETURN VALUES>
        //    True if success, false otherwise.
        //-------------------------------------------------------------------------------
        private bool phc10_Initialize()
        {
            return true;
        }

        //------------------------------------------------------------------------------
        // phc10_Terminate
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Clears driver cache.
        //
        // <ARGUMENTS>
        //    none.
        //
        // <RETURN VALUES>
        //    True if success, false otherwise.
        //-------------------------------------------------------------------------------
        private bool phc10_Terminate()
        {
            // Join threads
            if (m_tmrOnTarget is object)
                JoinThread(ref m_tmrOnTarget);
            // The busy flag is cleared between the two joins, so a running timeout watcher exits
            // without firing a failure event.
            m_rotInProgress = false;
            if (m_tmrRotTimeout is object)
                JoinThread(ref m_tmrRotTimeout);

            return true;
        }

        //------------------------------------------------------------------------------
        // phc10_GetActualPosition
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Gets the Probe Head actual position. This is an asynchronous request
        //      with an async callback. If there is a requet in progress this
        //      procedure hung up.
        //
        // <ARGUMENTS>
        //    phRot     : A & B Probe Head rotation angles (units).
        //
        // <RETURN VALUES>
        //    RETURN_CODE.
        //-------------------------------------------------------------------------------
        private RETURN_CODE phc10_GetActualPosition(ref PH_POSITION phRot)
        {
            string packet = "";
            string temp;
            int ind;

            // Send get angles command and check if everything is ok
            if (Send(PHC10_GET_STATUS, ref packet) != true)
                return RETURN_CODE.workpiececollision;

            // Look for a probe head error
            PH_ERROR phERR = phc10_AnalizeError(packet);
            if (phERR != PH_ERROR.none)
                return RETURN_CODE.workpiececollision;

            // Get A
            ind = packet.IndexOf("A");
            int indB = packet.IndexOf("B");
            if (ind == -1)
                // String not found
                return RETURN_CODE.devicebusy;

            // The A value runs from just after "A" up to "B", or to the end of the packet when
            // there is no "B". For "8A25.0B45.0" this gives "25.0". A value that is not a number
            // makes Convert throw instead of returning a code.
            temp = packet.Substring(ind + 1, (indB != -1 ? indB : packet.Length) - (ind + 1));
            // The invariant culture makes "25.0" parse the same way under every regional setting.
            phRot.A = (float)Convert.ToDouble(temp, CultureInfo.InvariantCulture);

            if (indB == -1)
                // String not found
                return RETURN_CODE.devicebusy;

            // Get B
            temp = packet.Substring(indB + 1);
            phRot.B = (float)Convert.ToDouble(temp, CultureInfo.InvariantCulture);

            return RETURN_CODE.success;

        }

        //------------------------------------------------------------------------------
        // phc10_GetMode
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Gets the control probe head mode. This is a synchronous request.
        //      No async callback is provided.
        //
        // <ARGUMENTS>
        //    phMode    : Probe Head operation mode.
        //
        // <RETURN VALUES>
        //    RETURN_CODE.
        //-------------------------------------------------------------------------------
        private RETURN_CODE phc10_GetMode(ref PH_MODE phMode)
        {
            string packet = null;

            // Check if rotation in progress
            if (m_rotInProgress == true)
            {
                phMode = PH_MODE.none;
                return RETURN_CODE.devicebusy;
            }

            // Send get mode command and check if everything is ok
            if (Send(PHC10_GET_STATUS, ref packet) != true)
            {
                phMode = PH_MODE.none;
                return RETURN_CODE.workpiececollision;
            }

            // Analize the probe head mode
            phMode = phc10_AnalizeMode(packet);
            return RETURN_CODE.success;
        }

        //------------------------------------------------------------------------------
        // phc10_GetError
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Gets the probe head error state. This is a synchronous request.
        //      No async callback is provided.
        //
        // <ARGUMENTS>
        //    phERR     : Probe Head error state.
        //
        // <RETURN VALUES>
        //    RETURN_CODE.
        //-------------------------------------------------------------------------------
        private RETURN_CODE phc10_GetError(ref PH_ERROR phERR)
        {
            string packet = null;

            // Check if rotation in progress
            if (m_rotInProgress == true)
            {
                phERR = PH_ERROR.busy;
                return RETURN_CODE.devicebusy;
            }

            // Send get mode command and check if everything is ok
            if (Send(PHC10_GET_STATUS, ref packet) != true)
            {
                phERR = PH_ERROR.communications_error;
                return RETURN_CODE.workpiececollision;
            }

            // Analize the probe head error
            phERR = phc10_AnalizeError(packet);
            return RETURN_CODE.success;
        }

        //------------------------------------------------------------------------------
        // phc10_Rotate
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Commands the Probe Head to rotate to a given position. This procedure
        //      checks the PH state. Normal behabiour for the probe head is to accept
        //      commands since last one ("E\r") is returned to CMM controller.
        //
        //    - The procedure reports an error via the end of rotation event if the
        //      rotation timeout expires.
        //
        // <ARGUMENTS>
        //    phRot     : A & B Probe Head rotation angles (units).
        //
        // <RETURN VALUES>
        //    RETURN_CODE.
        //-------------------------------------------------------------------------------
        private RETURN_CODE phc10_Rotate(ref PH_POSITION phRot)
        {
            string packet = null;
            string cmd;
            string cmdResponse = AB_SETTING_PCKT;

            // Send rotate commands and checks results
            cmd = "A" + phRot.A.ToString("0.0", CultureInfo.InvariantCulture);
            if (Send(cmd, ref packet) != true)
            {
                // A failed send still starts the timeout thread with zero milliseconds, so a
                // failed rotation still clears the busy flag and fires end-of-rotation with
                // communications_error.
                JoinThread(ref m_tmrRotTimeout);
                m_tmrRotTimeout = new Thread(Start_tmrRotTimeout);
                m_tmrRotTimeout.Start(0);
                return RETURN_CODE.workpiececollision;
            }
            // The head must acknowledge each angle command with exactly "V"; any other reply stops
            // the sequence before the B command.
            if (packet != cmdResponse)
            {
                JoinThread(ref m_tmrRotTimeout);
                m_tmrRotTimeout = new Thread(Start_tmrRotTimeout);
                m_tmrRotTimeout.Start(0);
                return RETURN_CODE.misalignedSeries;
            }

            cmd = "B" + phRot.B.ToString("0.0", CultureInfo.InvariantCulture);
            if (Send(cmd, ref packet) != true)
            {
                JoinThread(ref m_tmrRotTimeout);
                m_tmrRotTimeout = new Thread(Start_tmrRotTimeout);
                m_tmrRotTimeout.Start(0);
                return RETURN_CODE.workpiececollision;
            }
            if (packet != cmdResponse)
            {
                JoinThread(ref m_tmrRotTimeout);
                m_tmrRotTimeout = new Thread(Start_tmrRotTimeout);
                m_tmrRotTimeout.Start(0);
                return RETURN_CODE.misalignedSeries;
            }

            // Check rotation timeout
            JoinThread(ref m_tmrRotTimeout);
            m_tmrRotTimeout = new Thread(Start_tmrRotTimeout);
            // If the busy flag is still set after 10000 ms, the watcher reports the rotation as
            // failed.
            m_tmrRotTimeout.Start(PHC10_WAIT_ROTATION_COMPLETE);

            // Call update command to close the command sequence
            Send(PHC10_UPDATE, ref packet);

            return RETURN_CODE.success;
        }

        //------------------------------------------------------------------------------
        // phc10_fireEndRot
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Fires the end of rotation event.
        private void phc10_fireEndRot(PH_ERROR rotSTS)
        {
            // Fire the PHEndRotation event
            o_PHEndRotation(rotSTS);
        }


        //------------------------------------------------------------------------------
        // JoinThread
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Closes unfinished threads.
        //
        // <ARGUMENTS>
        //    t         : Thread reference.
        //
        // <RETURN VALUES>
        //    none
        //-------------------------------------------------------------------------------
        private void JoinThread(ref Thread t)
        {
            // Each join can wait up to 10000 ms before the thread is aborted, so callers may block
            // for that long.
            if (!(t is null))
            {
                t.Join(PHC10_WAIT_ROTATION_COMPLETE);
                if (t.IsAlive)
                    t.Abort();
                // The field is cleared so the next caller creates a new thread instead of joining
                // one that has finished.
                t = null;
            }
        }

        // PH_OnTarget timer function
        private void Start_tmrOnTarget()
        {
            m_rotInProgress = false;
            o_PHStatus(new PH_STATUS() { IsRotationInProgress = false });
            phc10_fireEndRot(PH_ERROR.none);
        }

        // PH_ROT_dummy timer function
        private void Start_tmrRotTimeout(object timeout)
        {
            // A timeout of 0 makes the loop run once (about 1 ms) and then report failure while
            // the busy flag is still set.
            int timeOutValue = Convert.ToInt32(timeout);
            Stopwatch sw = new Stopwatch();
            sw.Start();
            bool rotDone;
            do
            {
                // The loop ends early when another path clears the busy flag, and then this
                // watcher does not fire a second event.
                rotDone = (m_rotInProgress == false);
                Thread.Sleep(1);
            }
            while (!(sw.ElapsedMilliseconds >= timeOutValue | rotDone));

            // Normal operation, so return and leave timer
            if (m_rotInProgress == true)
            {
                m_rotInProgress = false;
                o_PHStatus(new PH_STATUS() { IsRotationInProgress = false });
                phc10_fireEndRot(PH_ERROR.communications_error);
            }

        }

        //------------------------------------------------------------------------------
        // phc10_AnalizeMode
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Computes the Proble Head mode string "S\r".
        //
        // <ARGUMENTS>
        //    pckt      : Response to "S\r" command: <XON><state>A<Angle>B<Angle><XOFF>
        //                                         or
        //                                           <XON><error#><E><XOFF>
        //
        //  example - hardset mode : <XON>H0E<XOFF>
        //
        // <RETURN VALUES>
        //    PH_MODE   : PH_MODE.hardware | PH_MODE.software
        //-------------------------------------------------------------------------------
        private PH_MODE phc10_AnalizeMode(string pckt)
        {
            // Search for hardware operation mode
            if (pckt.IndexOf("H") != -1)
                return PH_MODE.hardware;

            // Search for software operation mode
            if (pckt.IndexOf("M") != -1)
                return PH_MODE.software;

            // Should never reach this point. Return hardware.
            return PH_MODE.hardware;
        }

        //------------------------------------------------------------------------------
        // phc10_AnalizeError
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Computes the Proble Head error response string "S\r".
        //      Search order do matter.
        //
        // <ARGUMENTS>
        //    pckt      : Response to "S\r" command: <XON><state>A<Angle>B<Angle><XOFF>
        //                                         or
        //                                           <XON><error#><E><XOFF>
        //
        //  example - internal error  : <XON>4203<XOFF> or <XON>4208<XOFF>
        //  example - buffer too many: <XON>4121<XOFF>
        //  example - no error      : <XON>8A25.0B45.0<XOFF> or <XON>00E<XOFF>
        //
        // <RETURN VALUES>
        //    PH_ERROR   : Returns one of the following values:
        //      PH_ERROR.none
        //      PH_ERROR.ok
        //      PH_ERROR.command
        //      PH_ERROR.hardware_limit
        //      PH_ERROR.disk_full
        //      PH_ERROR.disk_error
        //      PH_ERROR.gold_contact
        //      PH_ERROR.collision
        //-------------------------------------------------------------------------------
        private PH_ERROR phc10_AnalizeError(string pckt)
        {
            // Search for no error
            if (pckt.IndexOf("E") != -1)
                return PH_ERROR.ok;

            // Search for gold contact 
            if (pckt.IndexOf("C") != -1)
                return PH_ERROR.gold_contact;

            // Search for probe head error (too many errors)
            if (pckt.IndexOf("J") != -1)
                return PH_ERROR.hardware_limit;

            // Search for disk error (2 types)
            int ind1 = pckt.IndexOf("F");
            int ind4 = pckt.IndexOf("D");
            // "F" together with "D" is a disk error. "F" alone is disk full, so this test must
            // come before the single-letter checks.
            if ((ind1 != -1) & (ind4 != -1))
                return PH_ERROR.disk_error;
            if (ind1 != -1)
                return PH_ERROR.disk_full;

            // Search for COMMAND error
            if (pckt.IndexOf("O") != -1)
                return PH_ERROR.command;

            // Search for ZEISS DUPORT error
            if (ind4 != -1)
                return PH_ERROR.collision;

            // A normal position reply such as "8A25.0B45.0" matches no letter and gives none.
            return PH_ERROR.none;
        }




        //------------------------------------------------------------------------------
        // phc10_Reset
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Resets the probe head when error has occurred. Recover servo enabling 
        //      if there is an emergency stop in place.
        //
        // <ARGUMENTS>
        //    none      .
        //
        // <RETURN VALUES>
        //    RETURN_CODE
        //-------------------------------------------------------------------------------
        private RETURN_CODE phc10_Reset()
        {
            PH_ERROR phERR = PH_ERROR.none;
            PH_POSITION phRot = new PH_POSITION() { A = 0.0, B = 0.0 };

            trace(true, "phc10_Reset", "");

            // Look for the probe head actual mode
            RETURN_CODE err = RETURN_CODE.success;
            // A successful error query means the head answered, so no recovery move is made.
            // Otherwise the current position, or 0/0 if the read fails, is sent back as a
            // rotation.
            RETURN_CODE mReturn = phc10_GetError(ref phERR);
            if (mReturn == RETURN_CODE.success)
                trace(true, "phc10_Reset", "Not required");
            else
            {
                phc10_GetActualPosition(ref phRot);
                err = phc10_Rotate(ref phRot);
            }
            return err;
        }

        //------------------------------------------------------------------------------
        // Send
        //------------------------------------------------------------------------------
        //
        // <EXECUTION>
        //    - Provides a synchronous communication path. Returns no until response is
        //      provided or timeout is expired.
        //
        // <ARGUMENTS>
        //    command   : Command to be sent to Probe Head.
        //    response  : Probe Head response to string command.
        //
        // <RETURN VALUES>
        //    True if response received. False otherwise.
        //-------------------------------------------------------------------------------
        private bool Send(string command, ref string response)
        {
            bool wasException = false;

            // Send command via serial bus.
            bool result = ((int)o_PH_Send(command, ref response).Code >= 0);

            // Reject command if the times out.
            if (response == XOFF)
            {
                return false;
            }

            // Reject command if the PH runs hardset mode.
            if (response == XON)
            {
                return false;
            }

            // Only the reply to the update command of a rotation in progress means the head has
            // moved: it ends the busy state and fires o_PHEndRotation with the analysed error
            // code. A failed update is left to the timeout watcher.
            if (m_rotInProgress && result && command == PHC10_UPDATE)
            {
                m_rotInProgress = false;
                wasException = true;
            }
            if (wasException)
            {
                wasException = false;
                PH_ERROR error_code = phc10_AnalizeError(response);
                phc10_fireEndRot(error_code);
            }

            return result;
        }

        #endregion

    }

}
