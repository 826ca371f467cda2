using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    using System;

    /// <summary>
    /// Print Report Footer.
    /// </summary>
    public class PrintFooterInfo
    {
        /// <summary>
        /// Gets or sets the software info.
        /// </summary>
        /// <value>
        /// The software information.
        /// </value>
        public string SoftwareInfo { get; set; }

        /// <summary>
        /// Gets or sets the print date.
        /// </summary>
        /// <value>
        /// The print date.
        /// </value>
        public string PrintDate { get; set; }

        /// <summary>
        /// Gets or sets the date printed.
        /// </summary>
        /// <value>
        /// The date printed.
        /// </value>
        public string DatePrinted { get; set; }

        /// <summary>
        /// Sets the print date value.
        /// </summary>
        /// <value>
        /// The print date value.
        /// </value>
        [XmlIgnore]
        public DateTime PrintDateValue
        {
            // Write-only: it formats the value straight into PrintDate, so the serialised XML
            // holds text in the configured format and culture, not a DateTime.
            set { this.PrintDate = value.ToString(SettingsManager.Instance.DateTimeFormat, SettingsManager.Instance.GetCurrentCulture()); }
        }
    }
}
