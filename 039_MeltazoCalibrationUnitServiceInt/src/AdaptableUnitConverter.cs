namespace Meltazo.Calibration.UnitService.Interface
{
    using System;

    /// <summary>
    /// Allows the implementation of <see cref="IUnitConverter"/> to be changed on the fly.
    /// </summary>
    public class AdaptableUnitConverter : IUnitConverter
    {
        #region Fields
        /// <summary>
        /// Target of every call. The constructor and the setter both reject null, so the delegating
        /// methods never need a null check of their own.
        /// </summary>
        private IUnitConverter m_inner;
        #endregion Fields

        #region Constructors
        /// <summary>
        /// Initialises a new instance of the <see cref="AdaptableUnitConverter"/> class.
        /// </summary>
        /// <param name="inner">
        /// An instance of the <see cref="IUnitConverter"/> conversion algorithm
        /// to which this instance will delegate to.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="inner"/> is <see langword="null"/>.
        /// </exception>
        public AdaptableUnitConverter(IUnitConverter inner)
        {
            // Checked at construction, so a missing converter fails here rather than at the first
            // conversion.
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }

            m_inner = inner;
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the <see cref="IUnitConverter"/> instance that will perform the actual
        /// conversion.
        /// </summary>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <see langword="null"/>.
        /// </exception>
        public IUnitConverter Inner
        {
            get { return m_inner; }
            // Replacing the inner converter changes the result of every later call made through
            // this instance. Quantities already converted earlier are not recomputed.
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                m_inner = value;
            }
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Converts from the specified unit to a unit of measurement underlying the dimension.
        /// </summary>
        /// <param name="quantity">
        /// The quantity to convert.
        /// </param>
        /// <returns>
        /// The quantity converted to the underlying dimension.
        /// </returns>
        public double ConvertToPrimary(double quantity)
        {
            // Pure delegation. The rule applied is whatever the inner converter holds at the
            // moment of the call.
            return m_inner.ConvertToPrimary(quantity);
        }

        /// <summary>
        /// Converts from a unit of measurement underlying the dimension to the specified unit.
        /// </summary>
        /// <param name="quantity">
        /// The quantity to convert.
        /// </param>
        /// <returns>
        /// The quantity converted to the specified unit.
        /// </returns>
        public double ConvertToUnit(double quantity)
        {
            return m_inner.ConvertToUnit(quantity);
        }
        #endregion Methods
    }
}
