/*
 * Holds one laser frame's status, signal strength, counters and trigger data. The laser state is
 * not stored on its own: it lives in bits 10 to 12 of Status. The copy constructor copies every
 * stored field.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Devices.XL.Serialization;

namespace Meltazo.Calibration.Devices.XL
{

    public class XLFrame
    {
        public XLLaserState LaserState
        {
            // Example: a Status of 0x0800 gives (0x0800 & 0x1C00) >> 10 = 2.
            get { return (XLLaserState)(((int)Status & 0x1C00) >> 10); }
            set
            {
                Int32 iValue = (int)value;
                // The mask clears only bits 10 to 12, so every other status flag survives the
                // update.
                int mask = ~0x1C00;

                Int32 iStatus = (int)Status;
                iStatus = iStatus & mask;        // reset the status bits 10 to 12
                // States must fit in three bits (0 to 7), because the shifted value is ORed in as
                // it is.
                iStatus |= (iValue << 10);       // insert the new state
                Status = (XLLaserStatus)iStatus;
            }
        }

        public XLLaserStatus Status { get; set; }
        public Int32 SignalStrength { get; set; }
        public Int64 Count { get; set; }
        public UInt64 Timestamp { get; set; }

        public XLTriggerKind TriggerKind { get; set; }
        public double TriggerTime { get; set; }

        public XLFrame()
        {

        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
                        MessageId = "0")]
        public XLFrame(XLFrame copy)
        {
            Guard.ArgumentNotNull(copy, nameof(copy));

            // LaserState needs no copy of its own, since it is held inside Status.
            Status = copy.Status;
            SignalStrength = copy.SignalStrength;
            Count = copy.Count;
            Timestamp = copy.Timestamp;
            TriggerKind = copy.TriggerKind;
            TriggerTime = copy.TriggerTime;
        }
    }
}
