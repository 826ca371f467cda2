using System;
using System.Collections.Generic;
using Meltazo.Calibration.Properties;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.Sensors
{
    /// <summary>
    /// A collection of material temperatures.
    /// </summary>
    /// <remarks>
    /// Typically, last time tag is added as one of the fields in this structure whenever measurements are retrieved from the device.
    /// </remarks>
    /// <seealso cref="IList{T}"/>
    [Serializable]
    public class MaterialTemperatureRecord : IList<SensorReading>
    {
        /// <summary>
        /// All the readings.
        /// </summary>
        private List<SensorReading> m_readings;

        /// <summary>
        /// A null source means an empty record; see the null check in the main constructor.
        /// </summary>
        public MaterialTemperatureRecord() : this(null)
        {
        }

        /// <summary>
        /// Accepts any IReading, but only SensorReading instances are kept.
        /// </summary>
        public MaterialTemperatureRecord(IEnumerable<IReading> readings)
        {
            m_readings = new List<SensorReading>();
            // A null sequence produces an empty record instead of throwing.
            if (readings == null)
            {
                return;
            }

            foreach (IReading currentReading in readings)
            {
                SensorReading reading = currentReading as SensorReading;
                // Both null elements and elements of another IReading type land here; either one
                // rejects the input.
                if (reading == null)
                {
                    throw new ArgumentException(Resources.Argument_CollectionContainsNulls, "readings");
                }

                // Readings are added in the order they are enumerated, and duplicates are kept.
                m_readings.Add(reading);
            }
        }

        /// <summary>
        /// Mean of the valid readings only; invalid ones are left out of both the sum and the
        /// count. With valid values 20.0, 21.0 and 22.5 and one invalid reading, the result is 63.5
        /// / 3 = 21.1666...
        /// </summary>
        public SensorReading AverageMaterialTemperature
        {
            get
            {
                double averageTemperature = 0;
                int validReadings = 0;

                foreach (SensorReading reading in m_readings)
                {
                    if (reading.Valid)
                    {
                        // A valid reading whose value is NaN makes the average NaN.
                        averageTemperature += reading.ValueOf;
                        validReadings++;
                    }
                }

                // Returned when there is no valid reading, which avoids a division by zero.
                // Callers get the shared Null instance, not a new reading.
                SensorReading result = SensorReading.Null;

                if (validReadings > 0)
                {
                    // The result carries status 0, no sensor name and no unit, whatever the source
                    // readings had.
                    result = new SensorReading(averageTemperature / validReadings);
                }

                return result;
            }
        }

        #region IList<SensorReading> Members

        public int IndexOf(SensorReading item)
        {
            return m_readings.IndexOf(item);
        }

        /// <summary>
        /// The null check keeps the AverageMaterialTemperature loop free of null references.
        /// </summary>
        public void Insert(int index, SensorReading item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            m_readings.Insert(index, item);
        }

        public void RemoveAt(int index)
        {
            m_readings.RemoveAt(index);
        }

        /// <summary>
        /// Out-of-range indexes throw ArgumentOutOfRangeException, from List.
        /// </summary>
        public SensorReading this[int index]
        {
            get
            {
                return m_readings[index];
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                m_readings[index] = value;
            }
        }

        #endregion

        #region ICollection<SensorReading> Members

        /// <summary>
        /// Same null rule as Insert and the indexer setter.
        /// </summary>
        public void Add(SensorReading item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            m_readings.Add(item);
        }

        public void Clear()
        {
            m_readings.Clear();
        }

        public bool Contains(SensorReading item)
        {
            // Uses SensorReading equality, so a distinct but equal reading counts as contained.
            return m_readings.Contains(item);
        }

        public void CopyTo(SensorReading[] array, int arrayIndex)
        {
            m_readings.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets the number of reading in the record.
        /// </summary>
        public int Count
        {
            get { return m_readings.Count; }
        }

        /// <summary>
        /// Gets whether this collection is read-only.
        /// </summary>
        /// <remarks>
        /// Note that even if this returns false, the client should be aware that the collection may be changed by
        /// the instances own internal code, even if this method returns false.
        /// </remarks>
        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Removes only the first equal reading.
        /// </summary>
        public bool Remove(SensorReading item)
        {
            return m_readings.Remove(item);
        }

        #endregion

        #region IEnumerable<SensorReading> Members

        public IEnumerator<SensorReading> GetEnumerator()
        {
            return m_readings.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion
    }
}
