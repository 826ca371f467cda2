using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// ViewModel for one data table on the card.
    /// </summary>
    public class StatisticsTableViewModel
    {
        string m_heading;

        /// <summary>
        /// Initializes a new instance of the <see cref="StatisticsTableViewModel" /> class.
        /// </summary>
        /// <param name="heading">The table header name.</param>
        /// <param name="data">Data model of the table.</param>
        /// <exception cref="System.ArgumentNullException">data</exception>
        public StatisticsTableViewModel(string heading, IList<StatisticsColumn> data)
        {
            // Heading may be null, but data may not; an empty list gives a table with no columns
            // and no rows.
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            DataTableObject = new System.Data.DataTable();
            // The invariant locale keeps DataTable sorting and comparison of the cell text
            // independent of the user's culture.
            DataTableObject.Locale = CultureInfo.InvariantCulture;
            Heading = heading;

            int rowCount = 0;
            foreach (var col in data)
            {
                string name = col.Name;
                // DataTable rejects duplicate column names, so every StatisticsColumn in data must
                // have a distinct Name.
                DataTableObject.Columns.Add(name);
                // The row count comes from the last column alone, so every column must hold at
                // least that many values, or the indexer below throws.
                rowCount = col.Values.Count;
            }

            for (int j = 0; j < rowCount; j++)
            {
                object[] values = new object[data.Count];
                int i = 0;
                foreach (var column in data)
                {
                    // The cells are filled by position, so values[i] lines up with the i-th column
                    // added above.
                    values[i] = column.Values[j];
                    i++;
                }

                DataTableObject.Rows.Add(values);
            }
        }

        /// <summary>
        /// Gets or sets the data table object.
        /// </summary>
        /// <value>
        /// The data table object.
        /// </value>
        public DataTable DataTableObject { get; set; }

        /// <summary>
        /// Heading of the data table.
        /// </summary>
        public string Heading
        {
            get
            {
                return m_heading;
            }

            set
            {
                m_heading = value;
                // The constructor creates the table before it sets Heading, so the table name
                // follows the heading from the start.
                if (DataTableObject != null)
                {
                    DataTableObject.TableName = value;
                }
            }
        }
    }
}
