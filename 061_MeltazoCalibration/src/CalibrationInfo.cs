/*
 * Holds a device's calibration record (the date, the organization that did it and a certificate
 * number) as a mutable, serializable value type whose equality compares all three fields. The
 * static Null value is the default struct, with DateTime.MinValue and both strings null. Because
 * == compares fields, any instance built from those same values equals Null.
 */
using System;

namespace Meltazo.Calibration
{
    [Serializable]
    public struct CalibrationInfo : IEquatable<CalibrationInfo>
    {
        private DateTime m_calibrationDate;
        private string m_organization;
        private string m_certificateNumber;

        public static readonly CalibrationInfo Null = new CalibrationInfo();

        public CalibrationInfo(DateTime calibrationDate, string organization, string certificateNumber)
        {
            m_calibrationDate = calibrationDate;
            m_organization = organization;
            m_certificateNumber = certificateNumber;
        }

        public DateTime CalibrationDate
        {
            get
            {
                return m_calibrationDate;
            }
            set
            {
                m_calibrationDate = value;
            }
        }

        public string Organization
        {
            get
            {
                return m_organization;
            }
            set
            {
                m_organization = value;
            }
        }

        public string CertificateNumber
        {
            get
            {
                return m_certificateNumber;
            }
            set
            {
                m_certificateNumber = value;
            }
        }

        /// <summary>
        /// Strings compare by value through string ==, so two nulls are equal but null and empty
        /// are not.
        /// </summary>
        public bool Equals(CalibrationInfo other)
        {
            return
                m_calibrationDate == other.m_calibrationDate &&
                m_certificateNumber == other.m_certificateNumber &&
                m_organization == other.m_organization;
        }

        /// <summary>
        /// Null and boxed values of any other type give false.
        /// </summary>
        public override bool Equals(object obj)
        {
            return
                obj is CalibrationInfo &&
                Equals((CalibrationInfo)obj);
        }

        public static bool operator ==(CalibrationInfo item1, CalibrationInfo item2)
        {
            return item1.Equals(item2);
        }

        public static bool operator !=(CalibrationInfo item1, CalibrationInfo item2)
        {
            return !(item1 == item2);
        }

        /// <summary>
        /// Starts from the date's hash and XORs in each non-null string, so a null field adds
        /// nothing; instances that are equal under Equals therefore hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            int result = m_calibrationDate.GetHashCode();
            if (m_certificateNumber != null)
            {
                result ^= m_certificateNumber.GetHashCode();
            }
            if (m_organization != null)
            {
                result ^= m_organization.GetHashCode();
            }
            return result;
        }
    }
}
