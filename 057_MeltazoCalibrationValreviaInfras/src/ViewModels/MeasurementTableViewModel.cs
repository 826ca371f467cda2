/*
 * Turns a list of measurement columns into a DataTable for display, with a leading 1-based row
 * number column followed by one table column per input column. Each cell is a measurement
 * converted to a unit and formatted as text, using a resolution and the culture from
 * SettingsManager. The first constructor treats the first input column as target values, shown in
 * the target unit with its symbol added to the header, and the rest as errors in the channel unit.
 * The second constructor shows every column in the channel unit.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    using System;
    using System.Globalization;
    using System.Collections.Generic;
    using System.Data;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.UnitService.Interface;
    public class MeasurementTableViewModel
    {
        private string m_heading;

        public MeasurementTableViewModel(string heading, IList<MeasurementTableColumn> data, IUnit channelUnit, IUnit targUnit, int errorRes, int targRes)
        {
            CultureInfo culture = SettingsManager.Instance.GetCurrentCulture();
            // The table must exist before Heading is assigned, because the Heading setter copies
            // the heading into TableName only when a table is present.
            DataTableObject = new DataTable();
            Heading = heading;
            ChannelUnit = channelUnit;
            TargetUnit = targUnit;
            int colIndex, rowIndex;
            colIndex = rowIndex = 0;
            DataTableObject.Columns.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Index"));
            foreach (MeasurementTableColumn column in data)
            {
                string colName = column.Name;
                if (colIndex == 0)
                {
                    colName += string.Format(" ({0})", targUnit.Symbol);
                }

                DataTableObject.Columns.Add(colName);
                // The row count is overwritten on each pass, so it ends as the last column's value
                // count, and every column needs at least that many values. Empty data gives only
                // the index column and no rows.
                rowIndex = column.Values.Count;
                colIndex++;
            }

            // Example: two columns named A and B with three values each give the headers Index, "A
            // (symbol)" and B, and rows that start with 1, 2 and 3.
            for (int r = 0; r < rowIndex; r++)
            {
                object[] rValues = new Object[data.Count + 1];
                int c = 1;
                rValues[0] = (r + 1);
                foreach (MeasurementTableColumn column in data)
                {
                    // c == 1 is the first input column, since slot 0 holds the row number.
                    if (c == 1)
                    {
                        rValues[c] = column.Values[r].ToUnit(TargetUnit).ToString(targRes, culture);
                    }
                    else
                    {
                        rValues[c] = column.Values[r].ToUnit(ChannelUnit).ToString(errorRes, culture);
                    }

                    c++;
                }

                DataTableObject.Rows.Add(rValues);
            }
        }

        public MeasurementTableViewModel(string heading, IList<MeasurementTableColumn> data, IUnit channelUnit, int errorRes)
        {
            CultureInfo culture = SettingsManager.Instance.GetCurrentCulture();
            DataTableObject = new DataTable();
            Heading = heading;
            ChannelUnit = channelUnit;
            int colIndex, rowIndex;
            colIndex = rowIndex = 0;
            DataTableObject.Columns.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Index"));
            foreach (MeasurementTableColumn column in data)
            {
                string colName = column.Name;
                DataTableObject.Columns.Add(colName);
                rowIndex = column.Values.Count;
                colIndex++;
            }

            for (int r = 0; r < rowIndex; r++)
            {
                object[] rValues = new Object[data.Count + 1];
                int c = 1;
                rValues[0] = (r + 1);
                foreach (MeasurementTableColumn column in data)
                {
                    rValues[c] = column.Values[r].ToUnit(ChannelUnit).ToString(errorRes, culture);
                    c++;
                }

                DataTableObject.Rows.Add(rValues);
            }
        }

        public IUnit ChannelUnit
        {
            get;
            set;
        }

        public IUnit TargetUnit
        {
            get;
            set;
        }

        public DataTable DataTableObject
        {
            get;
            set;
        }

        public string Heading
        {
            get
            {
                return m_heading;
            }

            set
            {
                m_heading = value;
                if (DataTableObject != null)
                {
                    DataTableObject.TableName = value;
                }
            }
        }
    }
}
