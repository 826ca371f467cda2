using System;


namespace Meltazo.Calibration
{
    /// <summary>
    /// default(DeviceInfo) has all four fields null. The constructor checks never run for it, and
    /// the setters accept null or empty values later.
    /// </summary>
    [Serializable]
    public struct DeviceInfo : IEquatable<DeviceInfo>
    {
        private string m_name;
        private string m_manufacturer;
        private string m_model;
        private string m_serialNumber;

        public DeviceInfo(string name, string manufacturer, string model, string serialNumber)
        {
            if (string.IsNullOrEmpty(name))
            {
                // An empty name is rejected as well, but it is still reported as
                // ArgumentNullException.
                throw new ArgumentNullException("name");
            }
            
            m_name = name;
            m_manufacturer = manufacturer;
            m_model = model;
            m_serialNumber = serialNumber;
        }

        /// <summary>
        /// Manufacturer may be null or empty. Only model and serial number are required, because
        /// together they form the name.
        /// </summary>
        public DeviceInfo(string manufacturer, string model, string serialNumber)
        {
            if (string.IsNullOrEmpty(model))
            {
                throw new ArgumentNullException("model");
            }
            if (string.IsNullOrEmpty(serialNumber))
            {
                throw new ArgumentNullException("serialNumber");
            }

            // Example: model "X200" and serial "00123" give the name "X200:00123".
            m_name = model + ":" + serialNumber;
            m_manufacturer = manufacturer;
            m_model = model;
            m_serialNumber = serialNumber;
        }

        /// <summary>
        /// The device info is used as check against the calibration maintained
        /// for that device. Having a name has proven problematic. Today, it
        /// is maintained for serialisation compatibility and the calibration
        /// checks are performed based off model+serial number.
        /// </summary>
        /// <seealso cref="Model"/>
        /// <seealso cref="SerialNumber"/>
        public string Name
        {
            get
            {
                return m_name;
            }
            set
            {
                m_name = value;
            }
        }
        
        /// <summary>
        /// Gets or sets a value indicating who made the device.
        /// </summary>
        public string Manufacturer
        {
            get
            {
                return m_manufacturer;
            }
            set
            {
                m_manufacturer = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating what model of the device this is.
        /// </summary>
        public string Model
        {
            get
            {
                return m_model;
            }
            set
            {
                m_model = value;
            }
        }
        
        /// <summary>
        /// Gets or sets a value indicating the devices serial number
        /// </summary>
        public string SerialNumber
        {
            get
            {
                return m_serialNumber;
            }
            set
            {
                m_serialNumber = value;
            }
        }

        /// <summary>
        /// Name takes part in equality, so two instances with the same model and serial number but
        /// different names compare unequal. Comparisons are ordinal.
        /// </summary>
        public bool Equals(DeviceInfo other)
        {
            return
                m_name == other.m_name &&
                m_manufacturer == other.m_manufacturer &&
                m_model == other.m_model &&
                m_serialNumber == other.m_serialNumber;

        }

        public override bool Equals(object obj)
        {
            return
                obj is DeviceInfo &&
                Equals((DeviceInfo)obj);
        }

        public static bool operator ==(DeviceInfo item1, DeviceInfo item2)
        {
            return item1.Equals(item2);
        }

        public static bool operator !=(DeviceInfo item1, DeviceInfo item2)
        {
            return !(item1 == item2);
        }

        /// <summary>
        /// Null fields contribute nothing. Because of XOR, two fields holding the same text cancel
        /// each other out in the hash.
        /// </summary>
        public override int GetHashCode()
        {
            int result = 0;
            if (m_name != null)
            {
                result ^= m_name.GetHashCode();
            }
            if (m_manufacturer != null)
            {
                result ^= m_manufacturer.GetHashCode();
            }
            if (m_model != null)
            {
                result ^= m_model.GetHashCode();
            }
            if (m_serialNumber != null)
            {
                result ^= m_serialNumber.GetHashCode();
            }
            return result;
        }
    }
}
