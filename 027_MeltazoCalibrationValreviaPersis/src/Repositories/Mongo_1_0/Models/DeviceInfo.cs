namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Represents the device that took a data unit.
    /// </summary>
    /// <remarks>
    /// While this iteration of the persistence layer only supports XM60, a future version may
    /// include a wider variety of instruments. This is why data units will be stored with an
    /// associated DeviceInfo that does not include anything specific to XM60.
    /// </remarks>
    [Serializable]
    public struct DeviceInfo : IEquatable<DeviceInfo> {
        #region Fields

        private string m_manufacturer;
        private string m_model;
        private string m_name;
        private string m_serialNumber;

        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of <see cref="DeviceInfo" />.
        /// </summary>
        /// <param name="name">
        /// Gets the name for the device.
        /// </param>
        /// <param name="manufacturer">
        /// The name of the device's manufacturer.
        /// </param>
        /// <param name="model">
        /// The model name.
        /// </param>
        /// <param name="serialNumber">
        /// The device serial number.
        /// </param>
        public DeviceInfo(string name, string manufacturer, string model, string serialNumber) {
            // Only the name is required here; manufacturer, model and serial number may be null or
            // empty. Throwing ArgumentNullException for an empty name keeps the same exception
            // type as the null case.
            if (string.IsNullOrEmpty(name)) {
                throw new ArgumentNullException("name");
            }

            m_name = name;
            m_manufacturer = manufacturer;
            m_model = model;
            m_serialNumber = serialNumber;
        }

        /// <summary>
        /// Initializes a new instance of <see cref="DeviceInfo" />.
        /// </summary>
        /// <param name="manufacturer">
        /// The name of the device's manufacturer.
        /// </param>
        /// <param name="model">
        /// The model name of the device.
        /// </param>
        /// <param name="serialNumber">
        /// The device serial number.
        /// </param>
        public DeviceInfo(string manufacturer, string model, string serialNumber) {
            // This overload builds the name from model and serial, so both must be non-empty; the
            // manufacturer may still be null.
            if (string.IsNullOrEmpty(model)) {
                throw new ArgumentNullException("model");
            }

            if (string.IsNullOrEmpty(serialNumber)) {
                throw new ArgumentNullException("serialNumber");
            }

            // A model "XM-60" with serial "123" gives the name "XM-60:123". Two devices with equal
            // model and serial therefore get the same name.
            m_name = model + ":" + serialNumber;
            m_manufacturer = manufacturer;
            m_model = model;
            m_serialNumber = serialNumber;
        }
        #endregion
   
        #region Properties

        /// <summary>
        /// Gets the device manufacturer.
        /// </summary>
        public string Manufacturer {
            // Every property has a setter even though the struct has value semantics. Changing a
            // field changes equality and the hash code, so a DeviceInfo that is a dictionary key
            // must not be modified.
            get { return m_manufacturer; }
            set { m_manufacturer = value; }
        }

        /// <summary>
        /// Gets the device model description.
        /// </summary>
        public string Model {
            get { return m_model; }
            set { m_model = value; }
        }

        /// <summary>
        /// Gets the device name.
        /// </summary>
        public string Name {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Gets the serial number.
        /// </summary>
        public string SerialNumber {
            get { return m_serialNumber; }
            set { m_serialNumber = value; }
        }
        #endregion

        #region Overloaded Operators

        /// <summary>
        /// Determines whether the specified items are not equal.
        /// </summary>
        /// <param name="item1">
        /// The first item to compare
        /// </param>
        /// <param name="item2">
        /// The second item to compare.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the specified items are not equal; otherwise <see langword="false" />.
        /// </returns>
        public static bool operator !=(DeviceInfo item1, DeviceInfo item2) {
            return !(item1 == item2);
        }

        /// <summary>
        /// Determines whether the specified items are equal.
        /// </summary>
        /// <param name="item1">
        /// The first item to compare
        /// </param>
        /// <param name="item2">
        /// The second item to compare.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the specified items are equal; otherwise <see langword="false" />.
        /// </returns>
        public static bool operator ==(DeviceInfo item1, DeviceInfo item2) {
            // As a struct, neither operand can be null, so this always compares the four fields
            // through Equals.
            return item1.Equals(item2);
        }
        #endregion

        #region IEquatable<DeviceInfo> Members
        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">
        /// The other object.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the current item is equal to the other parameter; otherwise, <see langword="false" />.
        /// </returns>
        public bool Equals(DeviceInfo other) {
            // Strings are compared ordinally and case-sensitively with ==. Two nulls are equal,
            // but null and an empty string are not.
            return (((
                this.m_name == other.m_name) && 
                this.m_manufacturer == other.m_manufacturer) && 
                this.m_model == other.m_model) && 
                this.m_serialNumber == other.m_serialNumber;
        }
        #endregion

        #region Overloaded Methods

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object. </param>
        /// <returns>
        /// <see langword="true" /> if the specified object is equal to the current object; otherwise, <see langword="false" />.
        /// </returns>
        public override bool Equals(Object obj) {
            // A boxed DeviceInfo compares by value. Any other type, or a null object, yields
            // false.
            return (obj is DeviceInfo) && Equals((DeviceInfo) obj);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="DeviceInfo" />.
        /// </returns>
        public override int GetHashCode() {
            // A default(DeviceInfo) has all fields null and hashes to 0. Null fields are skipped
            // so the hash never dereferences a null reference.
            int code = 0;

            if (this.m_name != null) {
                // With XOR, swapping equal strings between fields gives the same hash; equality
                // still tells such values apart.
                code ^= this.m_name.GetHashCode();
            }

            if (this.m_manufacturer != null) {
                code ^= this.m_manufacturer.GetHashCode();
            }

            if (this.m_model != null) {
                code ^= this.m_model.GetHashCode();
            }

            if (this.m_serialNumber != null) {
                code ^= this.m_serialNumber.GetHashCode();
            }

            return code;
        }
        #endregion
   }
} 
