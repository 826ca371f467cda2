/*
 * Receives callbacks from a Tangram event source and forwards the program-execution ones to a CMT
 * object, recording whether execution has started or ended. OnExecutionStarted resets CMT's
 * EndProgramError to 0 and OnEndOfProgram stores the reported code, so CMT keeps the last run's
 * error. Position, connection, input and status callbacks have empty bodies.
 */
using System;
using Tangram;
using ClassMT;

namespace ClassMT
{
    #region Event sink helper class

    internal sealed class TangramEvents_SinkHelper : ITangramEvents
    {
        private CMT _cmt;
        /// <summary>
        /// Set to esStarted by OnExecutionStarted and esEnded by OnEndOfProgram; no other callback
        /// changes it.
        /// </summary>
        private ExecStatus _ExecStatus;

        internal ExecStatus ExecStatus
        {
            get { return _ExecStatus; }
            set { _ExecStatus = value; }
        }

        /// <summary>
        /// locMT may be null; every forwarding handler checks before calling into it.
        /// </summary>
        public TangramEvents_SinkHelper(CMT locMT)
        {
            _cmt = locMT;
        }                


        void ITangramEvents.OnActualPosition(OleCoordinate coordinate)
        {
        }

        void ITangramEvents.OnConnected()
        {
        }

        void ITangramEvents.OnDisconnecting()
        {
        }

        void ITangramEvents.OnEndOfProgram(bool OkStatus, string DBPath, int inspectionID, int errCode)
        {
            _ExecStatus = ExecStatus.esEnded;

            if (_cmt != null)
            {
                // The error code is stored before the event is raised, so EndProgramError already
                // holds it while that event runs.
                _cmt.EndProgramError = errCode;
                _cmt.Raise_OnEndOfProgram(OkStatus, DBPath, inspectionID, errCode);
            }
        }

        void ITangramEvents.OnExecutionProgress(int Index, int Step, int StepCount)
        {
            if (_cmt != null)
                _cmt.Raise_OnExecutionProgress(Index, Step, StepCount);
        }

        void ITangramEvents.OnExecutionStarted(string DBPath)
        {
            _ExecStatus = ExecStatus.esStarted;

            if (_cmt != null)
            {
                _cmt.EndProgramError = 0;
                _cmt.Raise_OnExecutionStarted(DBPath);
            }
        }

        void ITangramEvents.OnInputChanged(int armID, int maskIndex, int previousMask, int bitMask)
        {
        }

        void ITangramEvents.OnMessage(string messageID, string prompt, string title, Tangram.MessageButtons buttons, Tangram.MessageIcons icon, out Tangram.MessageAnswer retValue, out bool handled)
        {
            // Out parameters need values on every path; without a CMT the message is returned with
            // answer 0 and handled false.
            retValue = 0;
            handled = false;

            if (_cmt != null)
            {
                MessageAnswer TangramOUT = retValue; 
                _cmt.Raise_OnMessage(messageID, prompt, title, buttons, icon, out TangramOUT, out handled);
                retValue = TangramOUT;
            }        
        }
         
        void ITangramEvents.OnStatusChanged(TangramStatus Status)
        {
        }        
    }

    #endregion
}
