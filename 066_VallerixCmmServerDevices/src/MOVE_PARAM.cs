/*
 * Carries motion limits for each kind of travel (positioning, measuring, scanning, calibration) as
 * a base value beside a current and a previous percentage, plus blending settings. wpcSetting
 * fills the base values from driver properties and sets both percentages to 100. wpcConfig sets
 * the blending distances.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public struct MOVE_PARAM
    {
        public Double actMovSpeed;
        public Double currMovSpeedPercent;
        public Double prevMovSpeedPercent;

        public Double actMovAcc;
        public Double currMovAccPercent;
        public Double prevMovAccPercent;

        public Double actMeasSpeed;
        public Double currMeasSpeedPercent;
        public Double prevMeasSpeedPercent;

        public Double actMeasAcc;
        public Double currMeasAccPercent;
        public Double prevMeasAccPercent;

        /// <summary>
        /// wpcConfig sets these to 10 and 1 and turns blending on.
        /// </summary>
        public Double maxBlendingDist;
        public Double currBlendingDist;
        public Boolean blendEnabled;

        public Double actScanSpeed;
        public Double currScanSpeedPercent;
        public Double prevScanSpeedPercent;

        /// <summary>
        /// wpcSetting does not touch the scan acceleration trio, so after it runs these keep
        /// whatever Empty() or the caller left in them.
        /// </summary>
        public Double maxScanAcc;
        public Double currScanAccPercent;
        public Double prevScanAccPercent;

        public Double maxCalibSpeed;
        public Double currCalibSpeedPercent;
        public Double prevCalibSpeedPercent;

        public Double maxCalibAcc;
        public Double currCalibAccPercent;
        public Double prevCalibAccPercent;

        /// <summary>
        /// new MOVE_PARAM() already zeroes every field, so the assignments below only spell out the
        /// defaults. blendEnabled = true is the one value that differs from a plain default struct.
        /// </summary>
        public static MOVE_PARAM Empty()
        {
            MOVE_PARAM m = new MOVE_PARAM();

            m.actMovSpeed         = 0.0;
            m.currMovSpeedPercent = 0.0;
            m.prevMovSpeedPercent = 0.0;

            m.actMovAcc           = 0.0;
            m.currMovAccPercent   = 0.0;
            m.prevMovAccPercent   = 0.0;

            m.actMeasSpeed        = 0.0;
            m.currMeasSpeedPercent = 0.0;
            m.prevMeasSpeedPercent = 0.0;

            m.actMeasAcc          = 0.0;
            m.currMeasAccPercent  = 0.0;
            m.prevMeasAccPercent  = 0.0;

            m.maxBlendingDist     = 0.0;
            m.currBlendingDist    = 0.0;
            m.blendEnabled        = true;

            m.actScanSpeed        = 0.0;
            m.currScanSpeedPercent = 0.0;
            m.prevScanSpeedPercent = 0.0;

            m.maxScanAcc          = 0.0;
            m.currScanAccPercent  = 0.0;
            m.prevScanAccPercent  = 0.0;

            m.maxCalibSpeed       = 0.0;
            m.currCalibSpeedPercent = 0.0;
            m.prevCalibSpeedPercent = 0.0;

            m.maxCalibAcc         = 0.0;
            m.currCalibAccPercent = 0.0;
            m.prevCalibAccPercent = 0.0;

            return m;
        }
    }
}
