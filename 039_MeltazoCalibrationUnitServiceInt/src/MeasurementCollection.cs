namespace Meltazo.Calibration.UnitService.Interface
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using Properties;

    /// <summary>
    /// Represents a collection measurements or quantitites (<c>double</c>).
    /// </summary>
    /// <example>
    ///   <code lang="CS" source="../CodeExamples/UnitExamples.cs" region="MeasurementCollection_C#"
    ///         title="Example showing the use of the measurement collection in C#" />
    ///   <code lang="VB" source="../CodeExamples/UnitExamples.vb" region="MeasurementCollection_VB"
    ///         title="Example showing the use of the measurement collection in VB.NET" />
    /// </example>
    public sealed class MeasurementCollection : IList<Measurement>
    {
        #region Fields
        /// <summary>
        /// The resolution of the measurements in the collection.
        /// </summary>
        private int m_resolution;

        /// <summary>
        /// The unit of measurement for the measurements in the collection.
        /// </summary>
        private IUnit m_unit;

        /// <summary>
        /// Primary quantities in the collection of measurements.
        /// </summary>
        private List<double> m_values;
        #endregion Fields

        #region Constructors
        /// <summary>
        /// Initialises a new instance of the <see cref="MeasurementCollection"/> class by using
        /// the given unit of measurement.
        /// </summary>
        /// <param name="values">
        /// The magnitude of the physical quantity in the specified unit.
        /// </param>
        /// <param name="unit">
        /// Unit of measurement.
        /// </param>
        /// <param name="resolution">
        /// The resolution for the measurement.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        public MeasurementCollection(IEnumerable<double> values, IUnit unit, int resolution)
        {
            // A null values sequence gives an empty collection, as handled in Initialize.
            this.Initialize(values, unit, resolution);
        }

        /// <summary>
        /// Initialises a new instance of the <see cref="MeasurementCollection"/> class by using
        /// the given unit of measurement.
        /// </summary>
        /// <param name="values">
        /// The magnitude of the physical quantity in the specified unit.
        /// </param>
        /// <param name="unit">
        /// Unit of measurement.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        public MeasurementCollection(IEnumerable<double> values, IUnit unit)
        {
            if (unit == null)
            {
                throw new ArgumentNullException("unit");
            }

            this.Initialize(values, unit, unit.DefaultPrecision);
        }

        /// <summary>
        /// Initialises a new instance of the <see cref="MeasurementCollection"/> class.
        /// </summary>
        /// <param name="values">
        /// The magnitude of the physical quantity in the specified unit.
        /// </param>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="values"/> is empty.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// The measurements in <paramref name="values"/> are not all the same unit.
        /// </exception>
        public MeasurementCollection(IEnumerable<Measurement> values)
        {
            // A null sequence is not checked, and an empty one is refused. The first element
            // decides the unit for the whole collection.
            IEnumerator<Measurement> enumerator = values.GetEnumerator();

            if (!enumerator.MoveNext())
            {
                throw new ArgumentException("values");
            }

            Measurement first = enumerator.Current;
            this.m_unit = first.Unit;
            // The resolution comes from the unit's DefaultPrecision. Each input measurement's own
            // Resolution is not kept.
            this.m_resolution = this.m_unit.DefaultPrecision;

            this.m_values = new List<double>();
            do
            {
                Measurement m = enumerator.Current;

                // Construction requires the very same unit instance. Later Add and Insert calls
                // accept any unit of the same dimension.
                if (!ReferenceEquals(m.Unit, first.Unit))
                {
                    throw new ArgumentException("values");
                }

                // Only primary quantities are stored. The unit and resolution of each input are
                // discarded.
                this.m_values.Add(m.PrimaryQuantity);
            }
            while (enumerator.MoveNext());
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets the number of items contained in the measurements.
        /// </summary>
        /// <value>The number of items contained in the measurements.</value>
        public int Count
        {
            get { return this.m_values.Count; }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="Measurement"/> is read-only.
        /// </summary>
        /// <value>
        /// <see langword="true"/> if the <see cref="Measurement"/> is read-only; otherwise
        /// <see langword="false"/>.
        /// </value>
        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Gets an <see cref="System.Collections.Generic.IEnumerable{T}"/> that allows iteration
        /// over all the quantities in the collection.
        /// </summary>
        /// <value>The quantity.</value>
        public IEnumerable<double> Quantity
        {
            get
            {
                // This iterator is deferred. The converter is captured on the first MoveNext, and
                // the values are converted one at a time as they are read.
                Func<double, double> converter = this.m_unit.Converter.ConvertToUnit;
                foreach (double d in this.PrimaryQuantity)
                {
                    yield return converter(d);
                }
            }
        }

        /// <summary>
        /// Gets or sets the resolution all the measurements in the collection.
        /// </summary>
        public int Resolution
        {
            get { return this.m_resolution; }

            set
            {
                // A negative resolution is refused here. The constructors taking a resolution do
                // not check for it.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value");
                }

                this.m_resolution = value;
            }
        }

        /// <summary>
        /// Gets or sets the unit of measurement.
        /// </summary>
        /// <exception cref="ArgumentException">
        /// Setting the <see cref="Unit"/> to a unit of a different dimension.
        /// </exception>
        public IUnit Unit
        {
            get { return this.m_unit; }

            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // Setting the same unit again returns early, so a Resolution chosen earlier is
                // kept.
                if (ReferenceEquals(this.m_unit, value))
                {
                    return;
                }

                // Values are held in primary form, so changing to another unit of the same
                // dimension needs no conversion of the stored list.
                if (!ReferenceEquals(this.m_unit.ParentDimension, value.ParentDimension))
                {
                    throw new ArgumentException(Resources.Arg_UnequalDimensions, "value");
                }

                this.m_unit = value;
                // A real unit change resets the resolution to the new unit's default. Set
                // Resolution after Unit to override it.
                this.m_resolution = this.m_unit.DefaultPrecision;
            }
        }

        /// <summary>
        /// Gets an <see cref="System.Collections.Generic.IEnumerable{T}"/> that allows iteration
        /// over all the primary quantities in the collection.
        /// </summary>
        /// <value>
        /// The primary quantity of the values in <see cref="System.Collections.Generic.IEnumerable{T}"/>.
        /// </value>
        private IEnumerable<double> PrimaryQuantity
        {
            // This read-only view wraps the live list. Adding or removing items while an
            // enumeration is in progress makes the enumerator throw InvalidOperationException.
            get { return this.m_values.AsReadOnly(); }
        }
        #endregion Properties
        #region Indexers
        /// <summary>
        /// Gets or sets the <see cref="Measurement"/> at the specified index.
        /// </summary>
        /// <value>A <see cref="Measurement"/> instance.</value>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="value"/> is not a compatible dimension with <see cref="Unit"/>.
        /// </exception>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// <paramref name="index"/> is out of range.
        /// </exception>
        public Measurement this[int index]
        {
            // Each read builds a new Measurement. Changing that copy never alters the stored
            // value.
            get { return new Measurement(this.m_unit.Converter.ConvertToUnit(this.m_values[index]), this.m_unit, this.m_resolution); }

            set
            {
                // Any unit of the same dimension is accepted. The value's own resolution is
                // dropped, and only its primary quantity is stored.
                if (!value.IsEqualDimension(this.m_unit))
                {
                    throw new ArgumentException(Resources.Arg_UnequalDimensions, "value");
                }

                this.m_values[index] = value.PrimaryQuantity;
            }
        }
        #endregion Indexers
        #region Methods

        /// <summary>
        /// Adds an <see cref="Measurement"/> to the end of the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="item">The <see cref="Measurement"/> to be added to the end of the
        /// <see cref="MeasurementCollection"/>. The value can never be <see langword="null"/>.
        /// </param>
        public void Add(Measurement item)
        {
            // An uninitialised measurement fails this check, because the collection's unit is
            // never null.
            if (!item.IsEqualDimension(this.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "item");
            }

            this.m_values.Add(item.PrimaryQuantity);
        }

        /// <summary>
        /// Adds the elements of the specified collection to the end of the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="collection">
        /// The collection of <see cref="Measurement"/> whose entries should be added to the end
        /// of the <see cref="MeasurementCollection"/>. The collection itself cannot be
        /// <see langword="null"/>.
        /// </param>
        public void AddRange(System.Collections.Generic.IEnumerable<Measurement> collection)
        {
            // Appending is an insert at Count, so the same checks and the per-item dimension test
            // apply.
            this.InsertRange(this.m_values.Count, collection);
        }

        /// <summary>
        /// Removes all elements from the <see cref="MeasurementCollection"/>.
        /// </summary>
        public void Clear()
        {
            this.m_values.Clear();
        }

        /// <summary>
        /// Creates a copy of the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <returns>A copy of the <see cref="MeasurementCollection"/> with its own list of values.</returns>
        public object Clone()
        {
            // MemberwiseClone shares the unit. Only the list of values is copied, so the clone and
            // the original change independently.
            MeasurementCollection clone = this.MemberwiseClone() as MeasurementCollection;

            List<double> values = null;

            if (this.m_values != null)
            {
                values = new List<double>();

                foreach (double value in this.PrimaryQuantity)
                {
                    values.Add(value);
                }

                clone.m_values = values;
            }

            return clone;
        }

        /// <summary>
        /// Determines whether an element is in the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="item">
        /// The <see cref="Measurement"/> to locate in the <see cref="MeasurementCollection"/>.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if item is found in the <see cref="MeasurementCollection"/>;
        /// otherwise <see langword="false"/>.
        /// </returns>
        public bool Contains(Measurement item)
        {
            if (!item.IsEqualDimension(this.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "item");
            }

            // The match is an exact double comparison of primary quantities, not the tolerance
            // used by Measurement. A value that went through a different unit's conversion can
            // miss by the last bit.
            return this.m_values.Contains(item.PrimaryQuantity);
        }

        /// <summary>
        /// Copies the entire <see cref="MeasurementCollection"/> to a compatible one-dimensional
        /// array, starting at the specified index of the target array.
        /// </summary>
        /// <param name="array">
        /// The one-dimensional <see cref="System.Array"/> that is the destination of the elements
        /// copied from <see cref="MeasurementCollection"/>. The <see cref="System.Array"/> must
        /// have zero-based indexing.
        /// </param>
        /// <param name="arrayIndex">
        /// The zero-based index in array at which copying begins.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="array"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// <paramref name="arrayIndex"/> is less than zero.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// The number of elements in the source is greater than the available space from
        /// <paramref name="arrayIndex"/> to the end of the destination array.
        /// </exception>
        public void CopyTo(Measurement[] array, int arrayIndex)
        {
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            if (arrayIndex < 0)
            {
                throw new ArgumentOutOfRangeException("arrayIndex");
            }

            // The whole range must fit. For example, Count 3 at arrayIndex 2 needs a length of at
            // least 5.
            if (arrayIndex + this.m_values.Count > array.Length)
            {
                throw new ArgumentException(Resources.Arg_InvalidOffLen, "arrayIndex");
            }

            // Elements are produced by the enumerator, so each one is a new Measurement in the
            // collection's unit and resolution.
            foreach (Measurement measurement in this)
            {
                array[arrayIndex] = measurement;
                ++arrayIndex;
            }
        }

        /// <summary>
        /// Returns an <see cref="IEnumerator{T}"/> that iterates through the
        /// <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <returns>
        /// An <see cref="IEnumerator{T}"/> for the entire
        /// <see cref="MeasurementCollection"/>.
        /// </returns>
        public IEnumerator<Measurement> GetEnumerator()
        {
            // The converter is captured on the first MoveNext. Changing Unit in the middle of an
            // enumeration does not affect the remaining items.
            Func<double, double> converter = this.m_unit.Converter.ConvertToUnit;
            foreach (double value in this.PrimaryQuantity)
            {
                yield return new Measurement(
                    converter(value),
                    this.m_unit,
                    this.m_resolution);
            }
        }

        /// <summary>
        /// Searches for the specified <see cref="Measurement"/> and returns the zero-based
        /// index of the first occurrence within the entire <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="item">
        /// The <see cref="Measurement"/> to locate in the <see cref="MeasurementCollection"/>.
        /// The value can never be <see langword="null"/>.
        /// </param>
        /// <returns>
        /// The zero-based index of the first occurrence of item within the entire
        /// <see cref="MeasurementCollection"/>, if found; otherwise, -1.
        /// </returns>
        public int IndexOf(Measurement item)
        {
            if (!item.IsEqualDimension(this.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "item");
            }

            // Exact primary match, as in Contains. The first of any duplicates is returned.
            return this.m_values.IndexOf(item.PrimaryQuantity);
        }

        /// <summary>
        /// Inserts an element into the <see cref="MeasurementCollection"/> at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which item should be inserted.</param>
        /// <param name="item">
        /// The <see cref="Measurement"/> to insert at the specified index. The value can never
        /// be <see langword="null"/>.
        /// </param>
        public void Insert(int index, Measurement item)
        {
            if (!item.IsEqualDimension(this.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "item");
            }

            // Index range checking is left to List.Insert.
            this.m_values.Insert(index, item.PrimaryQuantity);
        }

        /// <summary>
        /// Inserts the elements of a collection into the <see cref="MeasurementCollection"/> at
        /// the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which the new elements should be inserted.</param>
        /// <param name="collection">
        /// The collection of <see cref="Measurement"/> whose entries should be inserted into the
        /// <see cref="MeasurementCollection"/>. The collection itself cannot be
        /// <see langword="null"/>.
        /// </param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="collection"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// <paramref name="index"/> is less than zero or greater than <see cref="Count"/> of <see cref="MeasurementCollection"/>.
        /// </exception>
        /// <remarks>
        /// <para>
        ///   If index is equal to the number of items in the <see cref="MeasurementCollection"/>, the
        ///   items are appended to the end of <see cref="MeasurementCollection"/>.
        /// </para>
        /// </remarks>
        public void InsertRange(int index, IEnumerable<Measurement> collection)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            // Only the start index is checked up front. If a later item fails the dimension check,
            // the items before it stay inserted.
            if (index < 0 || index > this.m_values.Count)
            {
                throw new ArgumentOutOfRangeException("index");
            }

            foreach (Measurement value in collection)
            {
                // The index advances after each insert, so the inserted items keep their input
                // order.
                this.Insert(index++, value);
            }
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="item">
        /// The <see cref="Measurement"/> to remove from the <see cref="MeasurementCollection"/>.
        /// </param>
        /// <returns>
        ///   <see langword="true"/> if item is successfully removed; otherwise,
        ///   <see langword="false"/>. This method also returns <see langword="false"/> if item was
        ///   not found in the <see cref="MeasurementCollection"/>.
        /// </returns>
        public bool Remove(Measurement item)
        {
            if (!item.IsEqualDimension(this.Unit))
            {
                throw new ArgumentException(Resources.Arg_UnequalDimensions, "item");
            }

            // Exact primary match, as in Contains. Only the first of any duplicates is removed.
            return this.m_values.Remove(item.PrimaryQuantity);
        }

        /// <summary>
        /// Removes the measurement at the specified index of the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the measurement to remove.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// <paramref name="index"/> is less than zero; or
        /// <br />- or -
        /// <br />greater than or equal to <see cref="Count"/>.
        /// </exception>
        public void RemoveAt(int index)
        {
            this.m_values.RemoveAt(index);
        }

        /// <summary>
        /// Removes a range of elements from the <see cref="MeasurementCollection"/>.
        /// </summary>
        /// <param name="index">
        /// The zero-based starting index of the range of elements to remove.
        /// </param>
        /// <param name="count">
        /// The number of elements to remove.
        /// </param>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <paramref name="index"/> is less than zero; or
        /// <br />- or -
        /// <br /><c>index</c> and <paramref name="count"/> do not denote a valid
        /// range of elements in the <see cref="MeasurementCollection"/>.
        /// </exception>
        public void RemoveRange(int index, int count)
        {
            this.m_values.RemoveRange(index, count);
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="IEnumerator"/> object that can be used to iterate through the
        /// <see cref="MeasurementCollection"/>.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Changes the quantities of all the measurements to that of the unit of the locale.
        /// </summary>
        /// <exception cref="ArgumentException">
        /// The locale unit of the scale is of a different <see cref="IDimension"/>.
        /// </exception>
        public void ToLocale()
        {
            // The Unit setter enforces the same dimension and resets the resolution to the locale
            // unit's default.
            this.Unit = this.m_unit.ParentScale.LocaleUnit;
        }

        /// <summary>
        /// Changes the quantities of all the measurements to that of the corresponding unit
        /// for the scale being converted to.
        /// </summary>
        /// <param name="name">The name of the scale.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="name"/> is <see langword="null"/> or empty.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <paramref name="name"/> is not the name of a scale for the <see cref="Unit"/>..
        /// </exception>
        public void ToScale(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            // Scale names are looked up on the unit's dimension, not on its current scale.
            if (!this.Unit.ParentDimension.Scales.ContainsKey(name))
            {
                throw new ArgumentException("name");
            }

            IScale scale = this.Unit.ParentDimension.Scales[name];

            // A unit with the same name in the target scale is preferred. Otherwise the scale's
            // locale unit is used.
            this.Unit = scale.Units.ContainsKey(this.Unit.Name) ? scale.Units[this.Unit.Name] : scale.LocaleUnit;
        }

        /// <summary>
        /// Assigns the specified values to the instance.
        /// </summary>
        /// <param name="values">
        /// The magnitude of the physical quantity in the specified unit.
        /// <c>null</c> to initialise an empty collection.
        /// </param>
        /// <param name="unit">Unit of measurement.</param>
        /// <param name="resolution">The resolution for the measurements in the collection.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="unit"/> is <see langword="null"/>
        /// </exception>
        private void Initialize(IEnumerable<double> values, IUnit unit, int resolution)
        {
            if (unit == null)
            {
                throw new ArgumentNullException("unit");
            }

            this.m_unit = unit;

            this.m_resolution = resolution;

            this.m_values = new List<double>();

            // Null values give an empty collection, not an error.
            if (values != null)
            {
                // Input values are in the given unit. They are converted once here and stored in
                // primary form.
                Func<double, double> converter = this.m_unit.Converter.ConvertToPrimary;

                foreach (double measureValue in values)
                {
                    double primaryQuantity = converter(measureValue);
                    this.m_values.Add(primaryQuantity);
                }
            }
        }
        #endregion Methods
    }
}
