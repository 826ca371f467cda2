/*
 * Extends Reading with an instrument's timestamp, signal strength and error kind, all fixed at
 * construction. The error kind alone decides the validity flag passed to the base class. Three
 * virtual recovery flags all return false here, so a subclass must override them to ask for
 * clearing an error, a restart or a position reset. ToString adds the three fields to the base
 * text.
 */
using System;
using System.Globalization;

namespace Meltazo.Calibration.Instrumentation
{
    /// <summary>
    /// A reading of an instrument with its timestamp, signal strength and error kind; it is valid
    /// only when the error kind is None.
    /// </summary>
    [Serializable]
    public class InstrumentReading : Reading
    {
        private readonly int m_timestamp;
        private readonly int m_signalStrength;
        private readonly InstrumentErrorKind m_errorKind;

        /// <summary>
        /// Validity is derived, not passed in: any error kind other than None makes the base
        /// reading invalid.
        /// </summary>
        public InstrumentReading(double value, int timestamp, int signalStrength, InstrumentErrorKind errorKind)
            : base(value, errorKind == InstrumentErrorKind.None)
        {
            m_timestamp = timestamp;
            m_signalStrength = signalStrength;
            m_errorKind = errorKind;
        }

        public int Timestamp
        {
            get { return m_timestamp; }
        }

        public int SignalStrength
        {
            get { return m_signalStrength; }
        }

        public InstrumentErrorKind ErrorKind
        {
            get { return m_errorKind; }
        }

        /// <summary>
        /// These defaults mean a plain InstrumentReading never requests recovery, whatever its
        /// error kind.
        /// </summary>
        public virtual bool IsClearErrorRequired
        {
            get { return false; }
        }

        public virtual bool IsRestartRequired
        {
            get { return false; }
        }

        public virtual bool IsResetPositionRequired
        {
            get { return false; }
        }

        public override string ToString()
        {
            // The numbers use the invariant culture so the text does not depend on the user's
            // locale; each field starts a new line after the base text.
            return base.ToString() + Environment.NewLine
                + "Timestamp: " + m_timestamp.ToString(CultureInfo.InvariantCulture) + Environment.NewLine
                + "SignalStrength: " + m_signalStrength.ToString(CultureInfo.InvariantCulture) + Environment.NewLine
                + "ErrorKind: " + m_errorKind.ToString();
        }
    }
}
