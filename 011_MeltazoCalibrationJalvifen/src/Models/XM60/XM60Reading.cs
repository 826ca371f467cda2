/*
 * Holds one six-axis reading, three translation and three rotation values, in a string-keyed
 * table, so the named properties and the name-based Channel lookup share the same storage.
 * ToPoint3D and ToVector3D expose only the translation part.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Media.Media3D;
    using Meltazo.Calibration.Devices.XM;

    public class XM60Reading
    {
        private Dictionary<string, double> m_readings;

        public XM60Reading()
        {
            // All six keys are added here and none is ever removed, so the property indexers never
            // hit a missing key. A new reading is all zeros.
            m_readings = new Dictionary<string, double>();
            m_readings.Add("TX", 0.0);
            m_readings.Add("TY", 0.0);
            m_readings.Add("TZ", 0.0);
            m_readings.Add("RX", 0.0);
            m_readings.Add("RY", 0.0);
            m_readings.Add("RZ", 0.0);
        }

        /// <summary>
        /// Drops the first character and looks up the rest, so 'aTY' reads Ty. The match is
        /// case-sensitive, so 'aty' gives NaN. A one-character name also gives NaN, because it
        /// leaves an empty key.
        /// </summary>
        public double Channel(string fullChannelName)
        {
            if (string.IsNullOrEmpty(fullChannelName))
            {
                throw new ArgumentException("Invalid channel name", "fullChannelName");
            }

            var channelName = fullChannelName.Substring(1); // Remove the group name prefix

            if (m_readings.ContainsKey(channelName))
            {
                return m_readings[channelName];
            }

            return double.NaN;
        }

        public double Tx
        {
            get { return m_readings["TX"]; }
            set { m_readings["TX"] = value; }
        }

        public double Ty
        {
            get { return m_readings["TY"]; }
            set { m_readings["TY"] = value; }
        }

        public double Tz
        {
            get { return m_readings["TZ"]; }
            set { m_readings["TZ"] = value; }
        }

        public double Rx
        {
            get { return m_readings["RX"]; }
            set { m_readings["RX"] = value; }
        }

        public double Ry
        {
            get { return m_readings["RY"]; }
            set { m_readings["RY"] = value; }
        }

        public double Rz
        {
            get { return m_readings["RZ"]; }
            set { m_readings["RZ"] = value; }
        }

        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        public string Status
        {
            get { return ""; }
        }

        public LaunchStatus LaunchStatus { get; set; }
        public ReceiverStatus ReceiverStatus { get; set; }

        public Point3D ToPoint3D()
        {
            return new Point3D(Tx, Ty, Tz);
        }

        public Vector3D ToVector3D()
        {
            return new Vector3D(Tx, Ty, Tz);
        }
    }
}
