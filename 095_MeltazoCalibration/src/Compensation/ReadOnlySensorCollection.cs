/*
 * Exposes a string-keyed dictionary of environmental sensors as a read-only collection of the
 * sensors themselves. Key lookups go through ContainsKey, the indexer and TryGetValue, while
 * Count, Contains, CopyTo and enumeration all work on the dictionary's values. The dictionary is
 * held by reference, so changes made to it elsewhere show up here, and Add, Clear and Remove
 * always throw NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace Meltazo.Calibration.Compensation
{
  public class ReadOnlySensorCollection : ICollection<EnvironmentalSensor>
  {
    internal ReadOnlySensorCollection(IDictionary<string, EnvironmentalSensor> sensors)
    {
      m_sensors = sensors;
    }

    public bool ContainsKey(string key)
    {
      return m_sensors.ContainsKey(key);
    }
    public EnvironmentalSensor this[string key]
    {
      get
      {
        if (!m_sensors.ContainsKey(key))
        {
          throw new System.NotSupportedException();
        }
        return m_sensors[key];
      }
    }
    public bool TryGetValue(string key, out EnvironmentalSensor value)
    {
      return m_sensors.TryGetValue(key, out value);
    }

    #region ICollection<EnvironmentalSensor> Members

    public void Add(EnvironmentalSensor item)
    {
      throw new System.NotSupportedException();
    }

    public void Clear()
    {
      throw new System.NotSupportedException();
    }

    public bool Contains(EnvironmentalSensor item)
    {
      return m_sensors.Values.Contains(item);
    }

    public void CopyTo(EnvironmentalSensor[] array, int arrayIndex)
    {
      // Values land in the dictionary's own value order, the same order GetEnumerator yields them.
      m_sensors.Values.CopyTo(array, arrayIndex);
    }

    public int Count
    {
      get { return m_sensors.Count; }
    }

    public bool IsReadOnly
    {
      get { return true; }
    }

    public bool Remove(EnvironmentalSensor item)
    {
      throw new System.NotSupportedException();
    }

    #endregion

    #region IEnumerable<EnvironmentalSensor> Members

    public IEnumerator<EnvironmentalSensor> GetEnumerator()
    {
      return m_sensors.Values.GetEnumerator();
    }

    #endregion

    #region IEnumerable Members

    IEnumerator IEnumerable.GetEnumerator()
    {
      return m_sensors.Values.GetEnumerator();
    }

    #endregion

    /// <summary>
    /// Stored as passed to the constructor, not copied; every member reads it directly with no null
    /// check.
    /// </summary>
    IDictionary<string, EnvironmentalSensor> m_sensors;
  }
}
