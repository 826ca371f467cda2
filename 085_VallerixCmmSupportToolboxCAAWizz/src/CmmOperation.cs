using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Toolbox.CAAWizzard;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Holds one controller connection, set through SetCmc. Every reading and move goes through it.
    /// Methods that need it return UNINIZIALIZED until it is set.
    /// </summary>
    public class CmmOperation
    {
        #region Declaration

        /// <summary>
        /// buffer for averaging raw coordinates
        /// </summary>
        FifoBuffer<double>[] coords_nocomp_buffer=new FifoBuffer<double>[]{new FifoBuffer<double> (AVE_BUFFER_SIZE),
                                                                           new FifoBuffer<double> (AVE_BUFFER_SIZE),
                                                                           new FifoBuffer<double> (AVE_BUFFER_SIZE),
                                                                           new FifoBuffer<double> (AVE_BUFFER_SIZE)};

        /// coordinates without compensation
        /// </summary>
        double[] coords_nocomp = new double[4];

        /// averadge of coordinates 
        /// </summary>
        double[] coords_nocomp_ave = new double[4];

        /// coordinates with compensation
        /// </summary>
        double[] coords_comp = new double[4];

        /// size of the buffer for averaging coordinates
        /// </summary>
        const int AVE_BUFFER_SIZE = 4;

        /// Cmc Object
        /// </summary>
        Vallerix.Cmm.Driver.Devices.Cmc tCmc;

        // extended status of cmc
        // see Vallerix.Cmm.Driver.Devices.Cmc
        // for comments
        #region extended_status 
        double sx;
        double sy;
        double sz;
        double sr;
        bool isHomed;
        bool isMoving;
        bool haveProbePoints;
        bool isProbeDeflected;
        bool isMovesBufferFull;
        bool haveError;
        bool isHomedPhs;
        bool isEndOfSequence;
        CmcModes mode;
        CmcPhases phase;
        double sd;
        double se;
        bool isOverrideActive;
        bool isProbeEnabled;
        bool isProbeChangeDetected;
        bool isProbeChangeInProgress;
        bool isServoPowerOn;
        bool isMovesBufferLocked;
        bool isEmergencyButtonPressed;
        int errorNumber;
        int errorAxesBits;
        int moveid;
        int movesBufferCount;
        int probePointsBufferCount;
        #endregion

        #endregion

        #region ErrorToString 

        /// <summary>
        /// returns the string representation of the specified CMM_OP_STATUS value 
        /// </summary>
        /// <param name="value">CMM_OP_STATUS value</param>
        /// <returns>string representation of CMM_OP_STATUS value</returns>
        public string ErrorToString(CMM_OP_STATUS value)
        {
            string ret = "unknown";
            switch (value)
            {
                case CMM_OP_STATUS.ERROR_SEND_MOVES_FAILED: ret="Sending Moves Failed!";break;
                case CMM_OP_STATUS.OK: ret="Succeeded"; break;
                case CMM_OP_STATUS.REACHED_END_COORDINATE: ret = "Reached End Coordinate!"; break;
                case CMM_OP_STATUS.REACHED_START_COORDINATE: ret = "Reached Start Coordinate"; break;
                case CMM_OP_STATUS.UNINIZIALIZED: ret = "CmmOperation uninitialized!"; break;
                default: break;
            }
            return (ret);
        }

        #endregion

        #region GetRawPosition 

        /// <summary>
        /// returns the position without compensation
        /// </summary>
        /// <returns></returns>
        public double[] GetRawPosition()
        {
            // Returns the field array itself, not a copy, so later reads and MakeMove overwrite
            // what the caller holds.
            return (coords_nocomp);
        }

        #endregion
       
        #region ReadCmmRawPosition
        /// <summary>
        /// read raw coordinates from CMM
        /// </summary>
        /// <param name="coords">array for the coordinates</param>
        public CMM_OP_STATUS ReadCmmRawPosition(ref double[] coords)
        {
            double x=0, y=0, z=0, d=0, rx=0, ry=0, rz=0, rd=0, z2=0;
            string s1="", s2="", s3="", s4="", s5="", s6="", s7="", s8="", s9="";
            if (tCmc == null) return CMM_OP_STATUS.UNINIZIALIZED;
            // The final false asks for the position without compensation. Only the first four
            // values are kept; the rotations and unit strings are discarded.
            tCmc.GetPositionWithUnits(ref x, ref y, ref z, ref d, ref rx, ref ry,
            ref s1, ref s2, ref s3, ref s4, ref s5, ref s6,
            ref rz, ref s7, ref rd, ref s8, ref z2, ref s9, false);
            
            coords_nocomp[0] = x;
            coords_nocomp[1] = y;
            coords_nocomp[2] = z;
            coords_nocomp[3] = d;

            // add new point to buffer
            for (int i = 0; i < coords_nocomp.Length; i++)
            {
                coords_nocomp_buffer[i].Add(coords_nocomp[i]);
            }

            // calculate average
            for (int i=0;i<AVE_BUFFER_SIZE;i++)
            {
                coords_nocomp_ave[i] = 0;
                for (int j = 0; j < coords_nocomp_buffer[i].Count;j++)
                {
                    coords_nocomp_ave[i] += coords_nocomp_buffer[i][j];
                }

                coords_nocomp_ave[i] = coords_nocomp_ave[i] / coords_nocomp_buffer[i].Count;
            }

            // The caller's reference is replaced by the shared field array. Whatever array was
            // passed in is left untouched.
            coords = coords_nocomp;
            return (CMM_OP_STATUS.OK);

        }

        #endregion

        #region ReadCmmCompPosition

        /// <summary>
        /// read position with compensation
        /// </summary>
        /// <param name="coords">array for the coordinates</param>
        /// <returns>succeed or failed </returns>
        public CMM_OP_STATUS ReadCmmCompPosition(ref double[] coords)
        {

            double x = 0, y = 0, z = 0, d = 0, rx = 0, ry = 0, rz = 0, rd = 0, z2 = 0;
            string s1 = "", s2 = "", s3 = "", s4 = "", s5 = "", s6 = "", s7 = "", s8 = "", s9 = "";
            if (tCmc == null) return CMM_OP_STATUS.UNINIZIALIZED;

            // The final true asks for the compensated position.
            tCmc.GetPositionWithUnits(ref x, ref y, ref z, ref d, ref rx, ref ry,
                ref s1, ref s2, ref s3, ref s4, ref s5, ref s6,
                ref rz, ref s7, ref rd, ref s8, ref z2, ref s9, true);

            coords_comp[0] = x;
            coords_comp[1] = y;
            coords_comp[2] = z;
            coords_comp[3] = d;
                // Unlike the raw read, this writes into the caller's array, so it must be non-null
                // and hold at least four elements.
                coords[0] = x;
                coords[1] = y;
                coords[2] = z;
                coords[3] = d;

            return (CMM_OP_STATUS.OK);
        }

        #endregion

        #region ReadRawWithCompPosition
        /// <summary>
        /// read raw and comp coordinates from CMM
        /// </summary>
        /// <param name="raw_coords">array for the raw coordinates</param>
        /// <param name="comp_coords">array for the comp coordinates</param>
        public CMM_OP_STATUS ReadRawAndCompPosition(ref double[] raw_coords, ref double[] comp_coords)
        {
            double X = 0, Y = 0, Z = 0, D = 0,  XRaw = 0, YRaw = 0, ZRaw = 0, DRaw = 0;
            
            if (tCmc == null) return CMM_OP_STATUS.UNINIZIALIZED;
            tCmc.GetPositionCompRaw(ref X, ref Y, ref Z, ref D, ref XRaw, ref YRaw,
            ref ZRaw, ref DRaw);
            coords_comp[0] = XRaw;
            coords_comp[1] = YRaw;
            coords_comp[2] = ZRaw;
            coords_comp[3] = DRaw;
            
            coords_nocomp[0] = X;
            coords_nocomp[1] = Y;
            coords_nocomp[2] = Z;
            coords_nocomp[3] = D;

            // add new point to buffer
            for (int i = 0; i < coords_nocomp.Length; i++)
            {
                coords_nocomp_buffer[i].Add(coords_nocomp[i]);
            }

            // calculate average
            for (int i = 0; i < AVE_BUFFER_SIZE; i++)
            {
                coords_nocomp_ave[i] = 0;
                for (int j = 0; j < coords_nocomp_buffer[i].Count; j++)
                {
                    coords_nocomp_ave[i] += coords_nocomp_buffer[i][j];
                }

                coords_nocomp_ave[i] = coords_nocomp_ave[i] / coords_nocomp_buffer[i].Count;
            }


            // Both outputs become the shared field arrays, not copies.
            raw_coords = coords_nocomp;
            comp_coords = coords_comp;
            return (CMM_OP_STATUS.OK);
        }
        #endregion

        #region ReadAveragedRawPosition 
        /// <summary>
        /// read raw coordinates from CMM and 
        /// compute average of the last N coordinates
        /// </summary>
        /// <param name="coords">array for the coordinates</param>
        public CMM_OP_STATUS GetAveragedRawPosition( ref double[]coords)
        {
            // fill the buffer first
            for (int i = 0; i < AVE_BUFFER_SIZE - 1; i++)
            {
                ReadCmmRawPosition(ref coords);
                Thread.Sleep(10);
            }
            // read position into coordes
            ReadCmmRawPosition(ref coords);
            // Hands out the shared average array. It changes on every later raw read.
            coords = coords_nocomp_ave;
            return (CMM_OP_STATUS.OK);
        }

        #endregion

        #region GetStatus 

        /// <summary>
        /// read status from CMM into local variables
        /// </summary>
        /// <returns>succeed or failed </returns>
        CMM_OP_STATUS GetStatus()
        {
            if (tCmc == null) return CMM_OP_STATUS.UNINIZIALIZED;
            // Refreshes every status field in one call. IsMoving and IsHomed rely on this before
            // reading their flag.
            tCmc.GetXtdStatus(ref isMoving, ref haveProbePoints, ref isProbeDeflected, ref isMovesBufferFull, ref haveError, ref isHomed, ref isHomedPhs,
                ref isEndOfSequence, ref mode, ref phase, ref sx, ref sy, ref sz, ref sr,
                ref sd, ref se, ref isOverrideActive, ref isProbeEnabled,
                ref isProbeChangeDetected, ref isProbeChangeInProgress,
                ref isServoPowerOn, ref isMovesBufferLocked, ref isEmergencyButtonPressed,
                ref errorNumber, ref errorAxesBits, ref moveid, ref movesBufferCount,
                ref probePointsBufferCount);
            return (CMM_OP_STATUS.OK);
        }

        #endregion

        #region IsMoving 

        /// <summary>
        /// read from CAA if it is moving
        /// </summary>
        /// <returns>if it is moving</returns>
        public bool IsMoving()
        {
            CMM_OP_STATUS ret = GetStatus();
            // With no controller set this reports false. As a result, WaitUntilCmmStops and
            // WaitUntilCmmMoves return at once.
            if (ret != CMM_OP_STATUS.OK) return false;
            return (isMoving);
        }

        #endregion

        public bool IsHomed()
        {
            CMM_OP_STATUS ret = GetStatus();
            if (ret != CMM_OP_STATUS.OK) return false;
            return (isHomed);
        }
        #region Wait until CMM stops 

        /// <summary>
        /// wait until CMM stops moving
        /// </summary>
        public void WaitUntilCmmStops(int poll_interval)
        {
            while (IsMoving()) Thread.Sleep(poll_interval);
        }

        #endregion

        #region WaitUntilCmmMoves

        /// <summary>
        /// wait until CMM starts moving
        /// </summary>
        public void WaitUntilCmmMoves(int poll_interval)
        {
            // A move no longer in the controller's buffer (already run, or none sent) starts no more.
            while (!IsMoving() && movesBufferCount > 0) Thread.Sleep(poll_interval);
        }

        #endregion

        #region CalcStep 

        /// <summary>
        /// calculate next step position on the specified axis
        /// </summary>
        /// <param name="movingaxis">axis to move</param>
        /// <param name="dim">dim = number of coords of the start or endpos</param> 
        /// <param name="startpos">start position</param>
        /// <param name="endpos">end position</param>
        /// <param name="step">step</param>
        /// <param name="isDirectionPositive">direction of all other moving axes</param>
        /// <param name="id">start id as index of used coordinate. -1 means take a start or endpos as new start</param>
        /// <param name="targetpos">result: next position</param>
        /// <param name="targetid">result: index of used coordinate</param>
        /// <returns>succeed or failed</returns>
        public CMM_OP_STATUS CalcStep(CAAData.CMMAxis movingaxis, int dim, double startpos, double endpos, double step, bool isDirectionPositive, int id, ref double targetpos, ref int targetid)
        {
            double new_endpos=0;
            // id==-1: start of measurement
            if (id == -1)
            {
                if (isDirectionPositive)
                {
                    targetpos = startpos;
                    targetid = 0;
                }
                else
                {
                    targetpos = endpos;
                    targetid = dim - 1;
                }
                return (CMM_OP_STATUS.OK);
            }
            // Advances one entry along the axis coordinate list in the travel direction.
            if (isDirectionPositive) id++; else id--;

            // start > end but step positive
            if ((startpos > endpos) && (step > 0)) 
            {  
                step = step * -1;
            }

            // start < end but step negative
            if ((startpos < endpos) && (step < 0))
            {  
                step = step * -1;
            }

            // id >= size of coordinates
            if (id >= CAAWizzard.CaaData.Axis[(int)movingaxis].Coordinates.Length)
            {   
                new_endpos = CAAWizzard.CaaData.Axis[(int)movingaxis].Coordinates[CAAWizzard.CaaData.Axis[(int)movingaxis].Coordinates.Length - 1] + step;
            }

            // id <0 
            else if (id < 0)
            {  
                new_endpos = CAAWizzard.CaaData.Axis[(int)movingaxis].Coordinates[0] - step;
            }
            else
            {  // normal use of coordinates
                new_endpos = CAAWizzard.CaaData.Axis[(int)movingaxis].Coordinates[id];
            }
            // A target beyond endpos is clamped to endpos. targetid is left unchanged, and
            // REACHED_END_COORDINATE tells the caller to stop.
            if ((((startpos < endpos) && (new_endpos > endpos)) ||
                 ((startpos > endpos) && (new_endpos < endpos))))
            {
                targetpos = endpos;
                return (CMM_OP_STATUS.REACHED_END_COORDINATE);

            }
            // A target behind startpos is clamped to startpos in the same way, and targetid is
            // again left unchanged.
            if ((((startpos > endpos) && (new_endpos > startpos)) ||
                 ((startpos < endpos) && (new_endpos < startpos))))
            {
                targetpos = startpos;
                return (CMM_OP_STATUS.REACHED_START_COORDINATE);
            }
            targetpos = new_endpos;
            targetid = id;
            return (CMM_OP_STATUS.OK);
        }

        #endregion

        #region MakeStep 

        /// <summary>
        /// make one step from current position
        /// </summary>
        /// <param name="movingaxis">axis to move</param>
        /// <param name="dim">dim = number of coords of the start or endpos</param> 
        /// <param name="startpos">start position</param>
        /// <param name="endpos">end position</param>
        /// <param name="step">step</param>
        /// <param name="vel">velocity</param>
        /// <param name="isDirectionPositive">direction of all other moving axes</param>
        /// <param name="id">start id as index of used coordinate. -1 means take a start or endpos as new start</param>
        /// <param name="targetpos">result: next position</param>
        /// <param name="targetid">result: index of used coordinate</param>
        /// <returns>succeed or failed</returns>

        // id = -1 for the start of the measurement
        // isDirectionPositive is direction of all axes exept movingaxis
        public CMM_OP_STATUS MakeStep(CAAData.CMMAxis movingaxis, int dim, double startpos, double endpos, double step, double vel, bool isDirectionPositive, int id,  ref double targetpos, ref int targetid)
        {
             CMM_OP_STATUS ret=CalcStep(movingaxis, dim, startpos,  endpos, step,  isDirectionPositive,  id,ref targetpos, ref targetid);
             // No move is sent when the calculation hits either end. The clamped targetpos is
             // still returned to the caller.
             if (ret != CMM_OP_STATUS.OK) return (ret);
            
            return (MakeMove(CmcModes.CNC, movingaxis, isDirectionPositive, targetpos, vel));
            

        }

        #endregion

        #region MakeMove 

        /// <summary>
        /// move specified axis to specified position
        /// </summary>
        /// <param name="mode">CMC mode </param>
        /// <param name="ax">axis to move</param>
        /// <param name="isDirectionPositive">direction of all other moving axes</param>
        /// <param name="pos">position of the axis</param>
        /// <param name="vel">velocity</param>
        /// <returns>succeed or failed </returns>
        
        public CMM_OP_STATUS MakeMove(CmcModes mode, CAAData.CMMAxis ax, bool isDirectionPositive, double pos, double vel)
        {
            int moveid = 0;
            double[] coords = new double[4];
            if (tCmc == null) return CMM_OP_STATUS.UNINIZIALIZED;
            // The mode is set before the position is read and the move is sent.
            tCmc.Mode = mode;
            // read current position 
            CMM_OP_STATUS ret=ReadCmmRawPosition(ref coords);
            if (ret != CMM_OP_STATUS.OK)
            {
                    return (ret);
            }

            // change specified axis
            coords[(int)ax] = pos;
           
            Queue<IMovePoint> moves = new Queue<IMovePoint>();

            // velocity
            IMovePoint newMovePoint = new MovePoint(coords[0], coords[1], coords[2],coords[3],CncMoveTypes.Positioning, vel, 0, 0, 0,moveid);
            moves.Enqueue(newMovePoint);
            // A count of zero or less means the controller accepted no move points.
            int num_mp = tCmc.SendMoves(ref moves);
            if (num_mp <= 0)
            {
                return (CMM_OP_STATUS.ERROR_SEND_MOVES_FAILED);
            }
            else moveid++;

            return (CMM_OP_STATUS.OK);
        }

        #endregion

        #region DeactivateSoftwareLimits

        /// <summary>
        /// deactivates the software limits on the Cmm. software version 4.0 only
        /// </summary>
        /// <returns>true if successfull (version>=4.0), false if version is lower than 4.0</returns>
        public bool DeactivateSoftwareLimits()
        {
            // The switch is only sent when the controller reports at least this software version.
            // Otherwise nothing is sent and false is returned.
            if (tCmc.SoftwareVersion >= 31.4503025)
            {
                tCmc.Controller.Send("P1189=1");// grant the possibilitiy to change software limits
                return (true);
            }
            else
                return false;
        }
        #endregion DeactivateSoftwareLimits

        #region ActivateSoftwareLimits

        /// <summary>
        /// activates the software limits on the cmm software version 4.0 only
        /// </summary>
        /// <returns>true if successfull (version>=4.0), false if version is lower than 4.0</returns>
        public bool ActivateSoftwareLimits()
        {
            // Same version gate as DeactivateSoftwareLimits. Call this after calibration moves so
            // the limits are enforced again.
            if (tCmc.SoftwareVersion >= 31.4503025)
            {
                tCmc.Controller.Send("P1189=0");// revoke the possibility to change software limits
                return (true);
            }
            else
                return false;
        }
        #endregion ActivateSoftwareLimits

        #region SetCmmObject 

        /// <summary>
        /// set the Cmc object
        /// </summary>
        /// <param name="cmc">reference to Cmc object</param>
        public void SetCmc(ref Cmc cmc)
        {
            // The instance is shared with the caller. Nothing is copied.
            tCmc = cmc;
        }

        #endregion

    }

}
