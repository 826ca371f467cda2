/*
 * Carries the descriptive fields of a characteristic analysis for display, and exposes the test
 * date only as formatted text.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Model.Library;
using System;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class CharDescriptionViewModel : ICharacteristicDescriptionProvider
    {
        public string AnalysisName { get; set; }
        
        public string CharName { get; set; }
        
        public string AxisName { get; set; }
        
        public string MachineName { get; set; }

        /// <summary>
        /// The getter is private, so bindings read the date through TestDateString instead.
        /// </summary>
        public DateTime TestDate { private get; set; }
        public string TestDateString { get { return TestDate.ToString(DateTimeFormat); } }
        /// <summary>
        /// In a custom .NET format string, each slash is replaced by the current culture's date
        /// separator.
        /// </summary>
        private const string DateTimeFormat = "yyyy/MM/dd HH:mm:ss tt";
        public Model.Library.EquipmentItem TestEquipment { get; set; }
    }
}
