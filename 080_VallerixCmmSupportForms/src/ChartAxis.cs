using System;
using System.Collections.Generic;

namespace Vallerix.Cmm.Support.Forms
{
    /// <summary>
    /// One axis of a LineChart ("X", "Y1" or "Y2"): the data of its series keyed by series name,
    /// its unit and its scale. With AutoScale the scale follows the extrema of the series data (X
    /// values for "X", Y values otherwise); else Min and Max hold what was set. A scale without
    /// extent is widened by 1 either side.
    /// </summary>
    public class ChartAxis : Dictionary<string, ChartDataAxis>
    {
        private readonly string name;
        private bool autoScale = true;
        private float min;
        private float max;

        public event EventHandler ScaleChanged;

        public ChartAxis(string name)
        {
            this.name = name;
            Units = " ";
        }

        public string Name { get { return name; } }

        public string Units { get; set; }

        public bool AutoScale
        {
            get { return autoScale; }
            set { autoScale = value; OnScaleChanged(); }
        }

        public float Min
        {
            get { float lo, hi; Range(out lo, out hi); return lo; }
            set { min = value; OnScaleChanged(); }
        }

        public float Max
        {
            get { float lo, hi; Range(out lo, out hi); return hi; }
            set { max = value; OnScaleChanged(); }
        }

        /// <summary>
        /// The scale; one that would have no extent (an axis without series, or series of one
        /// value) spans 1 either side of its value, as the chart divides by the extent.
        /// </summary>
        private void Range(out float lo, out float hi)
        {
            lo = min;
            hi = max;
            if (autoScale && Count > 0)
            {
                lo = float.MaxValue;
                hi = float.MinValue;
                foreach (ChartDataAxis d in Values)
                {
                    lo = System.Math.Min(lo, name == "X" ? d.Min.X : d.Min.Y);
                    hi = System.Math.Max(hi, name == "X" ? d.Max.X : d.Max.Y);
                }
            }
            if (lo == hi) { lo -= 1; hi += 1; }
        }

        /// <summary>
        /// The smallest point count of the series on this axis, 0 when it has none.
        /// </summary>
        public int Samples
        {
            get
            {
                int n = int.MaxValue;
                foreach (ChartDataAxis d in Values) n = System.Math.Min(n, d.Values.Count);
                return Count == 0 ? 0 : n;
            }
        }

        /// <summary>
        /// Adds the series' data under its name, or refreshes it when the name is known.
        /// </summary>
        public void AddSeries(LineChartSeries s)
        {
            if (ContainsKey(s.Format.Name)) this[s.Format.Name].ExtremaChanged -= Data_ExtremaChanged;
            this[s.Format.Name] = s.Data;
            s.Data.ExtremaChanged += Data_ExtremaChanged;
            OnScaleChanged();
        }

        public bool RemoveSeries(string name)
        {
            if (!ContainsKey(name)) return false;
            this[name].ExtremaChanged -= Data_ExtremaChanged;
            Remove(name);
            OnScaleChanged();
            return true;
        }

        private void Data_ExtremaChanged(object sender, EventArgs e)
        {
            if (autoScale) OnScaleChanged();
        }

        private void OnScaleChanged()
        {
            if (ScaleChanged != null) ScaleChanged(this, EventArgs.Empty);
        }
    }
}
