namespace Meltazo.Calibration.UnitService.Interface
{
    using System;
    using System.Globalization;
    using Properties;

    /// <summary>
    /// Represents a physical quantity in a specified unit of measurement.
    /// </summary>
    /// <remarks>
    /// <para>
    ///   The <see cref="Measurement"/> structure represents a quantity of a measurement in
    ///   [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Dimensions.htm],
    ///   [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Scales.htm]
    ///   and [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Units.htm].
    ///   The quantity is held in the primary unit of the dimension, together with the unit it is
    ///   shown in and the resolution it is measured to.
    /// </para>
    /// <para>
    ///   Measurements are often only taken to the limited resolution of the device doing the
    ///   measurement. <see cref="Measurement"/> keeps this resolution in <see cref="Resolution"/> and
    ///   uses the resolution given at construction as the tolerance when measurements are compared.
    /// </para>
    /// <para>
    ///   <see cref="Measurement"/> instances of the same dimension can be added, subtracted and compared.
    /// </para>
    /// <para>
    ///   The `ToString` method can be used to format a <see cref="Measurement"/> as string in a
    ///   specific culture (see [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Measurements_ToStringCulture.htm]).
    ///   The `ToUnit` methods can be used to convert to another unit of the same
    ///   [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Dimensions.htm]
    ///   see [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Measurements_ToStringUnitScale.htm].
    /// </para>
    /// <para>
    ///   The quantity of an instance can be changed by using the `ModifyQuantity` and `Multiply` methods.
    /// </para>
    /// <para>
    ///   For more information on creating and using <c>Measurement</c>, see the <see cref="Measurement(double, IUnit)"/>
    ///   and <see cref="Measurement(double, IUnit, int)"/> constructors.
    /// </para>
    /// <para>
    ///   For more information on creating and using <c>IDimension</c>, <c>IUnit</c> and <c>IScale</c> see
    ///   [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/meltazo.calibration.nistunits_standardUnits.htm].
    ///   For more information on creating custom units see [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.CustomUnits%28v=Articles%29.htm].
    /// </para>
    /// </remarks>
    /// <example>
    ///   <code lang="CS" source="../CodeExamples/UnitExamples.cs" region="Measurement_C#"
    ///         title="Example showing the use of the measurement structure in C#" />
    ///   <code lang="VB" source="../CodeExamples/UnitExamples.vb" region="Measurement_VB"
    ///         title="Example showing the use of the measurement structure in VB.NET" />
    /// </example>
    public struct Measurement : IEquatable<Measurement>, IComparable<Measurement>, IFormattable
    {
        #region Fields

        /// <summary>
        /// Null measurement
        /// </summary>
        public static readonly Measurement Null = new Measurement();

        /// <summary>
        /// Tolerance based upon the resolution.
        /// </summary>
        private readonly double tolerance;

        /// <summary>
        /// The quantity in the primary unit of measurement.
        /// </summary>
        private double primaryQuantity;

        /// <summary>
        /// Precision when measuring a quantity.
        /// </summary>
        private int resolution;

        /// <summary>
        /// Unit of measurement.
        /// </summary>
        private IUnit unit;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initialises a new instance of the <see cref="Measurement"/> structure using the
        /// given magnitude of a physical quantity in the specified unit
        /// </summary>
        /// <param name="quantity">
        /// The quantity of the measurement.
        /// </param>
        /// <param name="unit">
        /// The unit of measurement.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        public Measurement(double quantity, IUnit unit)
            : this(quantity, unit, unit == null ? 0 : unit.DefaultPrecision, false)
        {
        }

        /// <summary>
        /// Initialises a new instance of the <see cref="Measurement"/> structure using the
        /// given magnitude of a physical quantity in the specified unit and precision.
        /// </summary>
        /// <param name="quantity">
        /// The quantity of the measurement.
        /// </param>
        /// <param name="unit">
        /// The unit of measurement.
        /// </param>
        /// <param name="resolution">
        /// The resolution for the measurement.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        public Measurement(double quantity, IUnit unit, int resolution)
            : this(quantity, unit, resolution, false)
        {
        }

        /// <summary>
        /// Initialises a new instance of the <see cref="Measurement"/> structure using the
        /// given magnitude of a physical quantity in the specified unit and precision.
        /// </summary>
        /// <param name="quantity">
        /// The quantity of the measurement.
        /// </param>
        /// <param name="unit">
        /// The unit of measurement.
        /// </param>
        /// <param name="resolution">
        /// The resolution for the measurement.
        /// </param>
        /// <param name="roundToResolution">
        /// <see langword="true"/> if the <paramref name="quantity"/> value is to be rounded
        /// to the <paramref name="resolution"/>; otherwise <see langword="false"/>.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        public Measurement(double quantity, IUnit unit, int resolution, bool roundToResolution)
        {
            // Only the default value (such as Null) can carry a null unit. Every constructor
            // rejects it, and the rest of the struct treats a null unit as "not initialised".
            if (unit == null)
            {
                throw new ArgumentNullException("unit");
            }

            this.unit = unit;

            this.resolution = resolution;
            // The tolerance is half of one step in the last shown digit. For example, resolution 2
            // gives 10^-2 / 2 = 0.005, and resolution 0 gives 0.5. It is fixed here, so a later
            // change to Resolution does not change how measurements compare.
            this.tolerance = Math.Pow(10, -this.resolution) / 2;

            if (roundToResolution)
            {
                // Rounding happens in the given unit, before conversion to primary. With
                // AwayFromZero, 2.5 at resolution 0 becomes 3 rather than 2. Math.Round only
                // accepts 0 to 15 digits, so a resolution outside that range throws when rounding
                // is requested.
                quantity = Math.Round(quantity, resolution, MidpointRounding.AwayFromZero);
            }

            // The value is stored in the primary unit. Measurements in different units of one
            // dimension can then be added and compared without converting each other.
            this.primaryQuantity = this.unit.Converter.ConvertToPrimary(quantity);
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets the underlying physical quantity (magnitude) of the dimension being measured in
        /// the primary unit of measurement for that dimension.
        /// </summary>
        public double PrimaryQuantity
        {
            get { return this.primaryQuantity; }
        }

        /// <summary>
        /// Gets the underlying physical quantity (magnitude) in the current unit.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public double Quantity
        {
            get
            {
                // A default-constructed instance has no unit and therefore no converter, so
                // reading Quantity on it is refused.
                if (this.unit == null)
                {
                    throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
                }

                // Quantity is converted on every read. After a round trip through the converter it
                // may differ from the constructor's value in the last bits.
                return this.unit.Converter.ConvertToUnit(this.primaryQuantity);
            }
        }

        /// <summary>
        /// Gets or sets the resolution for the measurement.
        /// </summary>
        public int Resolution
        {
            get { return this.resolution; }
            // Only the number of shown digits changes here. The tolerance set at construction
            // stays as it was.
            set { this.resolution = value; }
        }

        /// <summary>
        /// Gets the unit of measurement.
        /// </summary>
        public IUnit Unit
        {
            get { return this.unit; }
        }
        #endregion Properties

        #region Operators
        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is the absolute value of the specified
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="value">
        /// The <see cref="Measurement"/>.
        /// </param>
        /// <returns>
        /// A <see cref="Measurement"/> whose quantity is the absolute value of the quantity of value.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public static Measurement Abs(Measurement value)
        {
            if (value.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            // This is a struct copy, so unit, resolution and tolerance carry over unchanged. The
            // absolute value is taken of the primary quantity, not of Quantity. The two agree only
            // where the converter maps zero to zero.
            Measurement temp = value;
            temp.primaryQuantity = Math.Abs(temp.primaryQuantity);
            return temp;
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is the additive inverse of the specified
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="value">
        /// The <see cref="Measurement"/> to negate.
        /// </param>
        /// <returns>
        /// A <see cref="Measurement"/> that is value multiplied by negative one (-1).
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public static Measurement Negate(Measurement value)
        {
            if (value.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            // A copy, as in Abs. Only the sign of the primary quantity changes.
            Measurement temp = value;
            temp.primaryQuantity = -temp.primaryQuantity;
            return temp;
        }

        /// <summary>
        /// Subtracts one <see cref="Measurement"/> from another.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The <see cref="Measurement"/> to the left of the subtraction operator.
        /// </param>
        /// <param name="secondMeasurement">
        /// The <see cref="Measurement"/> to the right of the subtraction operator.
        /// </param>
        /// <returns>
        /// <para>
        ///   A <see cref="Measurement"/> that is the result of the operation.
        /// </para>
        /// <para>
        ///   The operation result will be in the unit of the first <see cref="Measurement"/>.
        /// </para>
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static Measurement operator -(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            return firstMeasurement.Subtract(secondMeasurement);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is the additive inverse of a specified
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="value">
        /// The <see cref="Measurement"/> to negate.
        /// </param>
        /// <returns>
        /// A <see cref="Measurement"/> that is a multiplied by negative one (-1).
        /// </returns>
        /// <exception cref="InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public static Measurement operator -(Measurement value)
        {
            return Negate(value);
        }

        /// <summary>
        /// Determines whether one specified <see cref="Measurement"/> is not equal to another
        /// specified <see cref="Measurement"/>.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first measurement to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second measurement to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is not equal to
        /// <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public static bool operator !=(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            // Unlike the ordering operators, a dimension mismatch here returns true instead of
            // throwing. Two uninitialised values count as the same dimension and go on to
            // CompareTo.
            if (!firstMeasurement.IsEqualDimension(secondMeasurement.Unit))
            {
                return true;
            }

            // Values within the left operand's tolerance count as equal, so this is not an exact
            // inequality test.
            return firstMeasurement.CompareTo(secondMeasurement) != 0;
        }

        /// <summary>
        /// Returns the product of a specified <see cref="Measurement"/> and a specified
        /// <see cref="double"/>.
        /// </summary>
        /// <param name="value">
        /// The <see cref="Measurement"/>.
        /// </param>
        /// <param name="factor">
        /// The <see cref="double"/>.
        /// </param>
        /// <returns>
        /// A <see cref="Measurement"/> that is the value of the
        /// <paramref name="value"/> parameter multiplied by the value of the
        /// <paramref name="factor"/> parameter.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="value"/> is <see langword="null"/>.
        /// </exception>
        public static Measurement operator *(Measurement value, double factor)
        {
            return value.Multiply(factor);
        }

        /// <summary>
        /// Returns the product of a specified <see cref="double"/> and a specified
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="value">
        /// The <see cref="Measurement"/>.
        /// </param>
        /// <param name="factor">
        /// The <see cref="double"/>.
        /// </param>
        /// <returns>
        /// A <see cref="Measurement"/> that is the value of the <paramref name="value"/>
        /// parameter multiplied by the value of the <paramref name="factor"/> parameter.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="value"/> is <see langword="null"/>.
        /// </exception>
        public static Measurement operator *(double factor, Measurement value)
        {
            return value.Multiply(factor);
        }

        /// <summary>
        /// Adds two <see cref="Measurement"/> values and returns the result.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The <see cref="Measurement"/> to the left of the addition operator.
        /// </param>
        /// <param name="secondMeasurement">
        /// The <see cref="Measurement"/> to the right of the addition operator.
        /// </param>
        /// <returns>
        /// The <see cref="Measurement"/> that is the result of adding <paramref name="firstMeasurement"/>
        /// and <paramref name="secondMeasurement"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static Measurement operator +(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            return firstMeasurement.Add(secondMeasurement);
        }

        /// <summary>
        /// Determines whether one specified <see cref="Measurement"/> is less than another specified
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first <see cref="Measurement"/> to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second <see cref="Measurement"/> to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is less than
        /// <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static bool operator <(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            // Goes through CompareTo, so operands of different dimensions throw ArgumentException,
            // and values within tolerance are neither less nor greater.
            return firstMeasurement.CompareTo(secondMeasurement) < 0;
        }

        /// <summary>
        /// Determines whether one <see cref="Measurement"/> is less than or equal to a second
        /// <see cref="Measurement"/>.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first <see cref="Measurement"/> to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second <see cref="Measurement"/> to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is less than or
        /// equal to <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static bool operator <=(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            return firstMeasurement.CompareTo(secondMeasurement) <= 0;
        }

        /// <summary>
        /// Determines whether two specified <see cref="Measurement"/> values are equal.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first measurement to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second measurement to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is equal to
        /// <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        public static bool operator ==(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            // A dimension mismatch gives false rather than an exception. Otherwise equality is the
            // tolerance-based CompareTo, not the exact Equals method.
            if (!firstMeasurement.IsEqualDimension(secondMeasurement))
            {
                return false;
            }

            return firstMeasurement.CompareTo(secondMeasurement) == 0;
        }

        /// <summary>
        /// Determines whether one specified <see cref="Measurement"/> is greater than another
        /// specified <see cref="Measurement"/>.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first <see cref="Measurement"/> to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second <see cref="Measurement"/> to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is greater than
        /// <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static bool operator >(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            return firstMeasurement.CompareTo(secondMeasurement) > 0;
        }

        /// <summary>
        /// Determines whether one specified <see cref="Measurement"/> is greater than or
        /// equal to another specified <see cref="Measurement"/>.
        /// </summary>
        /// <param name="firstMeasurement">
        /// The first <see cref="Measurement"/> to compare.
        /// </param>
        /// <param name="secondMeasurement">
        /// The second <see cref="Measurement"/> to compare.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="firstMeasurement"/> is greater than or
        /// equal to <paramref name="secondMeasurement"/>; otherwise <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <paramref name="firstMeasurement"/> or <paramref name="secondMeasurement"/> is
        /// <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="firstMeasurement"/> and <paramref name="secondMeasurement"/> are
        /// different dimensions.
        /// </exception>
        public static bool operator >=(Measurement firstMeasurement, Measurement secondMeasurement)
        {
            return firstMeasurement.CompareTo(secondMeasurement) >= 0;
        }
        #endregion Operators

        #region Methods

        /// <summary>
        /// Calculates the sum of this measurement and another measurement.
        /// </summary>
        /// <param name="measurement">
        /// The measurement to be used in the calculation.
        /// </param>
        /// <returns>
        /// The sum of this measurement and <paramref name="measurement"/> in the units of this measurement.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> or <paramref name="measurement"/> is <see langword="null"/>.
        /// </exception>
        public Measurement Add(Measurement measurement)
        {
            // An uninitialised left operand is refused outright. An uninitialised right operand
            // fails the dimension check below instead.
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            // The dimension is compared by the identity of the dimension object, not by name.
            if (!this.IsEqualDimension(measurement.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "measurement");
            }

            // The result keeps this instance's unit, resolution and tolerance. Because both values
            // are primary quantities, no unit conversion is needed before adding.
            Measurement temp = this;
            temp.primaryQuantity += measurement.primaryQuantity;
            temp.unit = this.unit;
            return temp;
        }

        /// <summary>
        /// Compares the current instance with another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this instance.</param>
        /// <returns>
        /// A value that indicates the relative order of the objects being compared. The return
        /// value has the following meanings: <list type="table"><listheader><term>Value</term>
        /// <description>Meaning</description></listheader> <item><term>Less than zero</term>
        /// <description>This instance is less than obj</description></item> <item><term>Zero</term>
        /// <description>This instance is equal to obj.</description></item> <item><term>Greater
        /// than zero</term> <description>This instance is greater than obj.</description></item>
        /// </list>
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// Tthis instance or <paramref name="other"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// this instance and <paramref name="other"/> are different dimensions.
        /// </exception>
        public int CompareTo(Measurement other)
        {
            // Two uninitialised measurements pass this check, and IsApproximately then reports
            // them equal.
            if (!this.IsEqualDimension(other.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "other");
            }

            // Uses this instance's tolerance only, so the result can depend on operand order. For
            // example, with the same unit, 1.00 at resolution 1 (tolerance 0.05) and 1.02 at
            // resolution 3 (tolerance 0.0005) compare as 0 one way and as ordered the other way.
            // The tolerance also makes equality non-transitive.
            if (this.IsApproximately(other))
            {
                return 0;
            }

            // Only reached when the values lie outside tolerance, so the sign follows the primary
            // quantities.
            return this.primaryQuantity.CompareTo(other.primaryQuantity);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns>
        /// true if the current object is equal to the other parameter; otherwise, false.
        /// </returns>
        public bool Equals(Measurement other)
        {
            // Equals is exact. It requires the same tolerance, unit instance, resolution and
            // primary quantity, so two values that == treats as equal can still be unequal here.
            if (!this.tolerance.Equals(other.tolerance))
            {
                return false;
            }

            if (!object.Equals(this.unit, other.unit))
            {
                return false;
            }

            if (!this.resolution.Equals(other.resolution))
            {
                return false;
            }

            return this.primaryQuantity.Equals(other.primaryQuantity);
        }

        /// <summary>
        /// Indicates whether this instance and a specified object are equal.
        /// </summary>
        /// <param name="obj">Another object to compare to.</param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="obj"/> and this instance are the same type
        /// and represent the same value; otherwise <see langword="false"/>.
        /// </returns>
        public override bool Equals(object obj)
        {
            // The type test already excludes null. A boxed Measurement is unboxed and compared
            // field by field.
            if ((obj != null) && (obj is Measurement))
            {
                return this.Equals((Measurement)obj);
            }

            return base.Equals(obj);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>
        /// A 32-bit signed integer that is the hash code for this instance.
        /// </returns>
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Determines whether the specified quantities and units are approximately equal using
        /// their resolution as the tollerance.
        /// </summary>
        /// <param name="other">The other measurement.</param>
        /// <returns>
        /// <see langword="true"/> if the measurements are approximatly equal; otherwise
        /// <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// This instance or <paramref name="other"/> is <see langword="null"/>.
        /// </exception>
        public bool IsApproximately(Measurement other)
        {
            // Different dimensions are simply "not approximately equal", without throwing.
            if (!this.IsEqualDimension(other.Unit))
            {
                return false;
            }

            // Two uninitialised values count as approximately equal. The checks above guarantee
            // both units are null, or neither is, when this line is reached.
            if (this.Unit == null && other.Unit == null)
            {
                return true;
            }

            // ToUnit leaves the primary quantity unchanged, so this only re-expresses the other
            // value in this unit. The tolerance below is therefore measured in this unit.
            double otherQuantity = other.ToUnit(this.Unit).Quantity;

            // A difference exactly equal to the tolerance still counts as equal. For example, with
            // tolerance 0.005, values 1.000 and 1.005 match.
            return Math.Abs(this.Quantity - otherQuantity) <= this.tolerance;
        }

        /// <summary>
        /// Determines whether the specified unit has the same underlying units of measurement
        /// as this instance.
        /// </summary>
        /// <param name="unit">The unit to compare.</param>
        /// <returns>
        /// <see langword="true"/> if the specified unit is equal; otherwise
        /// <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// This instance is <see langword="null"/> .
        /// </exception>
        public bool IsEqualDimension(IUnit unit)
        {
            // A null unit matches only another null unit, so an uninitialised measurement has a
            // "dimension" of its own.
            if (this.unit == null || unit == null)
            {
                return this.unit == null && unit == null;
            }

            // Reference identity is used. Two separate dimension objects describing the same
            // quantity are treated as different dimensions.
            return ReferenceEquals(this.unit.ParentDimension, unit.ParentDimension);
        }

        /// <summary>
        /// Determines whether the specified instance has the same underlying units of measurement
        /// as this instance.
        /// </summary>
        /// <param name="other">The other Measurement.</param>
        /// <returns>
        /// <see langword="true"/> if the underlying units are the same; otherwise
        /// <see langword="false"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// This instance or <paramref name="other"/> is <see langword="null"/> .
        /// </exception>
        public bool IsEqualDimension(Measurement other)
        {
            return this.IsEqualDimension(other.unit);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> by replacing the quantity value by the specified
        /// quantity using the same unit of the previous measurement and with no resolution.
        /// </summary>
        /// <param name="quantity">
        /// Quantity used for the <see cref="Measurement"/>.
        /// </param>
        /// <returns>
        /// A result of new <see cref="Measurement"/> to the desired quantity value
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public Measurement ModifyQuantity(double quantity)
        {
            return this.ModifyQuantity(quantity, false);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> by replacing the quantity value by the specified
        /// quantity using the same unit of the previous measurement.
        /// </summary>
        /// <param name="quantity">
        /// Quantity used for the <see cref="Measurement"/>.
        /// </param>
        /// <param name="roundToResolution">
        /// <see langword="true"/> if the <paramref name="quantity"/> value is to be rounded
        /// to the <see cref="Resolution"/>; otherwise <see langword="false"/>.
        /// </param>
        /// <returns>
        /// A result of new <see cref="Measurement"/> to the desired quantity value
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public Measurement ModifyQuantity(double quantity, bool roundToResolution)
        {
            // Without a unit there is no converter to map the new quantity to primary.
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            Measurement temp = this;

            if (roundToResolution)
            {
                // Rounds to the current Resolution, which may have been changed since
                // construction. The tolerance is still the one fixed at construction.
                quantity = Math.Round(quantity, this.Resolution, MidpointRounding.AwayFromZero);
            }

            // The new quantity is taken to be in this instance's unit. Only the primary quantity
            // of the copy changes.
            temp.primaryQuantity = this.unit.Converter.ConvertToPrimary(quantity);

            return temp;
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is the current instance multiplied
        /// by the specified value.
        /// </summary>
        /// <param name="value">
        /// The value to be used to multiple the this instance.
        /// </param>
        /// <returns>
        /// A result of new <see cref="Measurement"/> to the desired quantity value
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is <see langword="null"/>.
        /// </exception>
        public Measurement Multiply(double value)
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            // The product is built through the two-argument constructor. Resolution and tolerance
            // therefore come from the unit's DefaultPrecision, not from this instance. For
            // example, a value at resolution 4 in a unit with default 2 comes back at resolution 2
            // with tolerance 0.005.
            return new Measurement(this.Quantity * value, this.unit);
        }

        /// <summary>
        /// Calculates the difference between this instance and a specified <see cref="Measurement"/>.
        /// </summary>
        /// <param name="measurement">The measurement to subtract.</param>
        /// <returns>
        /// A new <see cref="Measurement"/> that is this minus measurement.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> or <paramref name="measurement"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// this instance and<paramref name="measurement"/> are different dimensions.
        /// </exception>
        public Measurement Subtract(Measurement measurement)
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            if (!this.IsEqualDimension(measurement.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "measurement");
            }

            // Mirrors Add: the difference of primary quantities is kept in this instance's unit,
            // resolution and tolerance.
            Measurement temp = this;
            temp.primaryQuantity -= measurement.primaryQuantity;
            temp.unit = this.unit;
            return temp;
        }

        /// <summary>
        /// Returns a string representation of this instance with the unit of measure and
        /// resolution.
        /// </summary>
        /// <returns>
        /// A string representation of this value.
        /// </returns>
        public override string ToString()
        {
            // Uses the current culture and this instance's Resolution as the number of decimals.
            return MeasurementFormatProvider.Format(this, String.Empty);
        }

        /// <summary>
        /// Returns a string representation of this value with the unit of measure and
        /// resolution, using the specified format.
        /// </summary>
        /// <param name="format">
        /// A standard or custom numeric format string.
        /// </param>
        /// <returns>
        /// A string representation of this value formatted as specified by the
        /// <paramref name="format"/> parameter.
        /// </returns>
        public string ToString(string format)
        {
            return MeasurementFormatProvider.Format(this, format);
        }

        /// <summary>
        /// Returns a String that represents this instance.
        /// </summary>
        /// <param name="formatProvider">
        /// An object that supplies format information about this instance.
        /// </param>
        /// <returns>
        /// A string representation of the value of this instance, formatted with the
        /// default format specifier.
        /// </returns>
        public string ToString(IFormatProvider formatProvider)
        {
            return this.ToString(null, formatProvider);
        }

        /// <summary>
        /// Returns a String that represents this instance.
        /// </summary>
        /// <param name="resolution">
        /// The resolution.
        /// </param>
        /// <param name="culture">
        /// The culture.
        /// </param>
        /// <returns>
        /// A string representation of the value of this instance, formatted with the
        /// default format specifier.
        /// </returns>
        public string ToString(int resolution, CultureInfo culture)
        {
            return MeasurementFormatProvider.Format(this, string.Empty, culture, resolution);
        }

        /// <summary>
        /// Returns a string representation of the measurement using the specified format and
        /// format provider.
        /// </summary>
        /// <param name="format">
        /// A standard or custom numeric format string.
        /// </param>
        /// <param name="formatProvider">
        /// An object that supplies format information about this instance.
        /// </param>
        /// <returns>
        /// A string representation of the value of this instance, formatted with the default
        /// format specified by <paramref name="format"/> and the current culture specified by
        /// <paramref name="formatProvider"/>.
        /// </returns>
        public string ToString(string format, IFormatProvider formatProvider)
        {
            if (formatProvider == null)
            {
                // A null provider falls back to the current culture.
                return this.ToString(format);
            }

            // A provider that supplies its own formatter, such as MeasurementFormatProvider, takes
            // over entirely, including the choice of culture.
            ICustomFormatter customFormat =
                formatProvider.GetFormat(this.GetType()) as ICustomFormatter;

            if (customFormat != null)
            {
                return customFormat.Format(format, this, formatProvider);
            }

            // A plain CultureInfo is used directly for the number format.
            CultureInfo culture = formatProvider as CultureInfo;
            if (culture != null)
            {
                return MeasurementFormatProvider.Format(this, format, culture);
            }

            // Any other provider is ignored, and formatting falls back to the current culture.
            return this.ToString(format);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is converted to a different unit of
        /// measurement.
        /// </summary>
        /// <param name="newUnit">
        /// The unit of measurement.
        /// </param>
        /// <returns>
        /// The results of a <see cref="Measurement"/> that is specified by the
        /// <paramref name="newUnit"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is unspecified.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="newUnit"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="newUnit"/> has a different dimension.
        /// </exception>
        public Measurement ToUnit(IUnit newUnit)
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            if (newUnit == null)
            {
                throw new ArgumentNullException("newUnit");
            }

            if (!this.IsEqualDimension(newUnit))
            {
                // A unit of another dimension cannot express the same primary quantity, so the
                // conversion is refused.
                throw new ArgumentException("newUnit");
            }

            Measurement ret = this;

            // The stored primary quantity never changes, so no numeric conversion is needed.
            // Switching to a different unit instance resets the resolution to that unit's
            // DefaultPrecision. The tolerance stays as constructed.
            if (!ReferenceEquals(newUnit, this.unit))
            {
                ret.unit = newUnit;

                ret.resolution = newUnit.DefaultPrecision;
            }

            return ret;
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> that is converted to a different unit of
        /// measurement by the specified name.
        /// </summary>
        /// <param name="name">
        /// The short name or name of a unit.
        /// </param>
        /// <returns>
        /// The results of a <see cref="Measurement"/> that is specified by the
        /// <paramref name="name"/>.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is unspecified.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="name"/> is <see langword="null"/> or empty.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="name"/> is not found in <see cref="IUnit"/>.
        /// </exception>
        public Measurement ToUnit(String name)
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            // An empty name is reported with ArgumentNullException, the same as null.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            // If the name is the same as the current unit name just return.
            if (this.unit.Name == name)
            {
                return this;
            }

            IUnit unit = null;

            // The current scale is searched first. A name present in both the scale and the
            // dimension therefore resolves to the scale's unit.
            if (this.Unit.ParentScale.Units.ContainsKey(name))
            {
                unit = this.Unit.ParentScale.Units[name];
            }
            else if (this.Unit.ParentDimension.Units.ContainsKey(name))
            {
                unit = this.Unit.ParentDimension.Units[name];
            }
            else
            {
                throw new ArgumentException(Resources.Arg_UnitsNameNotFound, "name");
            }

            // By using ToUnit(IUnit) it also updates the precision of the measurement from
            // the unit.
            return this.ToUnit(unit);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> in the locale unit of this measurement's scale.
        /// </summary>
        /// <returns>The measurement expressed in the locale unit.</returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is unspecified.
        /// </exception>
        public Measurement ToLocale()
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            return this.ToUnit(this.unit.ParentScale.LocaleUnit);
        }

        /// <summary>
        /// Returns a new <see cref="Measurement"/> in the corresponding unit of the named scale.
        /// </summary>
        /// <param name="name">The name of the scale.</param>
        /// <returns>The measurement expressed in a unit of the scale.</returns>
        /// <exception cref="System.InvalidOperationException">
        /// <see cref="Unit"/> is unspecified.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="name"/> is <see langword="null"/> or empty.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="name"/> is not the name of a scale for the <see cref="Unit"/>.
        /// </exception>
        public Measurement ToScale(string name)
        {
            if (this.unit == null)
            {
                throw new InvalidOperationException(Resources.InvalidOp_MeasurementNotInitialised);
            }

            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            if (!this.unit.ParentDimension.Scales.ContainsKey(name))
            {
                throw new ArgumentException("name");
            }

            // As in MeasurementCollection.ToScale: the unit of the same name in the scale, else
            // the scale's locale unit.
            IScale scale = this.unit.ParentDimension.Scales[name];
            return this.ToUnit(scale.Units.ContainsKey(this.unit.Name) ? scale.Units[this.unit.Name] : scale.LocaleUnit);
        }
        #endregion Methods
    }
}
