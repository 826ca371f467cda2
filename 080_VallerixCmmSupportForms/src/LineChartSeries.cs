/*
 * Links a stored data item definition to its chart axis data, and records each new series in a
 * static dictionary keyed by item and plot name. The constructor requires the item to exist in
 * DataBaseItem.DataItems. It reuses any ChartDataAxis already registered under the same item and
 * plot key or creates one, then registers itself. Sorting orders series by the items' SortIndex.
 */
using System;
using System.Collections.Generic;
using Vallerix.BrileLin.Driver;

namespace Vallerix.Cmm.Support.Forms
{
    public class LineChartSeries : IComparable<LineChartSeries>
    {
        private string name;
        private ChartDataAxis data;
        private IDataItem format;
        private static Dictionary<String, LineChartSeries> series = new Dictionary<string, LineChartSeries>();
        public static Dictionary<String, LineChartSeries> Series
        {
            get
            {
                return series;
            }
        }
        public static string GetKey(string data_name, string plot_name)
        {
            // Joins the two names with a dot; for example, "Temp" and "Main" give "Temp.Main".
            return data_name + "." + plot_name;
        }
        public LineChartSeries(String set_name, String item_name, String plot_name)
        {
            string cur_key;

            cur_key = DataBaseItem.GetKey(set_name, item_name);
            // Fails early with a plain Exception when the set and item pair is unknown, before any
            // axis lookup or registration.
            if (!(DataBaseItem.DataItems.ContainsKey(cur_key)))
                throw new System.Exception("Can not create LineChartSeries, because DataItem with key: " + cur_key + " does not exist");

            IDataItem format=DataBaseItem.DataItems[cur_key];
            IDataSource ds = DataBaseSource.DataSources[format.Name];

            string dataKey = ChartDataAxis.GetKey(item_name, plot_name);
            if (ChartDataAxis.ChartDataAxes.ContainsKey(dataKey))
            {
                data = ChartDataAxis.ChartDataAxes[dataKey];
            }
            else
            {
                data = new ChartDataAxis(set_name, item_name, plot_name);
            }
            this.format = format;


            this.name = item_name;
            // The key uses the item and plot names but not the set name. Dictionary.Add throws
            // ArgumentException if the same pair is constructed twice, after the axis has already
            // been looked up or created.
            series.Add(GetKey(item_name, plot_name), this);
        }

        public String Name
        {
            get
            {
                return name;
            }
        }

        public ChartDataAxis Data
        {
            get
            {
                return data;
            }
        }

        public IDataItem Format
        {
            get
            {
                return format;
            }
        }

        public int CompareTo(LineChartSeries other)
        {
            // Orders series in ascending SortIndex of their data items.
            return format.SortIndex.CompareTo(other.Format.SortIndex);
        }
    }
}
