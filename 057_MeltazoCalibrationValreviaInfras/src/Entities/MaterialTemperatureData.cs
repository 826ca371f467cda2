/*
 * Holds a named material temperature entry with a selection flag and a DataTable for data binding.
 * IsSelected and DataTableObject raise change notifications on every set, even when the value is
 * unchanged. Name raises no notification.
 */
using System.Data;
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities
{
    public class MaterialTemperatureData : BindableBase
    {
        public MaterialTemperatureData(string materialTemperatureName)
        {
            Name = materialTemperatureName;
        }

        private bool m_selected;
        public bool IsSelected
        {
            get { return m_selected; }
            set { m_selected = value; OnPropertyChanged("IsSelected"); }
        }

        private DataTable m_dataTable;

        public DataTable DataTableObject
        {
            get { return m_dataTable; }
            set { m_dataTable = value; OnPropertyChanged("DataTableObject"); }
        }

        public string Name { get; set; }

        /// <summary>
        /// Returns Name, so a bound list shows the entry by its name.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
