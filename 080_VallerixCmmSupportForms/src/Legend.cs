/*
 * Keeps the ordered list of data items that a chart legend shows. Items can be appended, cleared
 * or removed by name, and Series returns the live list rather than a copy.
 */
using System;
using System.Collections.Generic;
using Vallerix.BrileLin.Driver;

namespace Vallerix.Cmm.Support.Forms
{
    public class Legend
    {
        private List<IDataItem> series = new List<IDataItem>();

        public Legend()
        {
        }

        public void AddSeries(IDataItem s)
        {
            series.Add(s);
        }

        public void ClearSeries()
        {
            series.Clear();
        }

        public bool RemoveSeries(String name)
        {
            bool reply = false;

            for (int i = 0; i < series.Count; i++)
            {
                if (series[i].Name.CompareTo(name) == 0)
                {
                    series.RemoveAt(i);
                    // Steps back so the item that moved into slot i is also checked, which removes
                    // every match rather than only the first.
                    i--;
                    reply = true;
                }
            }

            return reply;
        }

        public List<IDataItem> Series
        {
            get
            {
                return series;
            }
        }

    }
}
