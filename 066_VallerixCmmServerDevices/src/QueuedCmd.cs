/*
 * A mutable record for one queued controller command: what kind of command it is, where it stands
 * in its lifecycle, the tags that identify it, up to three positions and one numeric value. Every
 * property reads or writes its backing field directly, with no checks, so callers must keep the
 * values consistent themselves.
 */
#region

using Vallerix.Cmm.Server.Devices.Interface;

#endregion

namespace Vallerix.Cmm.Server.Devices
{
    public class QueuedCMD
    {
        /// <summary>
        /// Numbering starts at 1, so a freshly constructed command holds status 0, which matches
        /// none of the named members until a caller assigns one.
        /// </summary>
        public enum CMD_STATUS
        {
            CMD_PENDING = 1,
            CMD_IN_PROGRESS,
            CMD_STOPPED,
            CMD_COMPLETED,
        }

        /// <summary>
        /// Also numbered from 1, so the default value 0 of a new instance names no command type.
        /// </summary>
        public enum CMD_TYPE
        {
            CMD_MOVE = 1,
            CMD_PROBE,
            CMD_SET_APPROACH,
            CMD_SET_SEARCH,
            CMD_SET_RETRACT,
            CMD_SET_MOVE_SPEED,
            CMD_SET_MOVE_ACC,
            CMD_SET_MEAS_SPEED,
            CMD_SET_MEAS_ACC,
            CMD_SET_BLEND_DIST,
            CMD_SYNCHRO_MOTIONLESS,
            CMD_PROBE_CALIB,
            CMD_CIRCULAR_MOVE,
        }

        #region private members

        /// <summary>
        /// Plain tag of this command; it is stored separately from the tag passed to the controller
        /// in wpcTag.
        /// </summary>
        private int m_tag;
        private int m_wpcTAG;
        private CMD_TYPE m_cmdType;
        private tCmcPosition m_point;
        private CMD_STATUS m_status;
        /// <summary>
        /// A single numeric value carried with the command; the type decides whether it is read at
        /// all.
        /// </summary>
        private double m_data;
        private tCmcPosition m_auxilaryPoint1;
        private tCmcPosition m_auxilaryPoint2;
        #endregion

        #region public methods

        public int tag
        {
            get { return m_tag; }
            set { m_tag = value; }
        }

        public int wpcTag
        {
            get { return m_wpcTAG; }
            set { m_wpcTAG = value; }
        }

        public CMD_TYPE cmdType
        {
            get { return m_cmdType; }
            set { m_cmdType = value; }
        }

        public tCmcPosition targetPNT
        {
            get { return m_point; }
            set { m_point = value; }
        }

        // The 'Point' data type has no 3rd parameter, so calls that have 3 different points use the next two poperties.
        public tCmcPosition auxilaryPNT1
        {
            get { return m_auxilaryPoint1; }
            set { m_auxilaryPoint1 = value; }
        }

        public tCmcPosition auxilaryPNT2
        {
            get { return m_auxilaryPoint2; }
            set { m_auxilaryPoint2 = value; }
        }

        public CMD_STATUS Status
        {
            get { return m_status; }
            set { m_status = value; }
        }

        public double data
        {
            get { return m_data; }
            set { m_data = value; }
        }

        #endregion
    }
}
