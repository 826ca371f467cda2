using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using System;
using System.IO;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Print
{
    /// <summary>
    /// Base Data Model used for printing, allows for various paramaters to be displayed such as machine name, software versions test types
    /// and also provides the Logo
    /// </summary>
   public class BasePrintModel
   {
        /// <summary>
        /// Instiantise the BasePrintModel class.
        /// </summary>
        public BasePrintModel()
        {
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            // Default logo is logo.gif in the application folder; callers may replace it.
            LogoPath = Path.Combine(applicationPath, "logo.gif");
        }

      /// <summary>
      /// Gets or sets the name of the characteristic
      /// </summary>
      public string CharacteristicName { get; set; }

      /// <summary>
      /// Gets or sets the path to the stylesheet for the document.
      /// </summary>
      public string StyleSheetPath { get; set; }

      /// <summary>
      /// Gets or sets the machine name.
      /// </summary>
      public string MachineName { get; set; }

        /// <summary>
      /// Gets or sets the serial number.
      /// </summary>
      public string SerialNumber { get; set; }

        /// <summary>
      /// Gets or sets the axis name.
      /// </summary>
      public string AxisName { get; set; }

        /// <summary>
        /// Gets or sets the formatted Test Date for the Print model.
        /// </summary>
        public string TestDate { get; set; }

      /// <summary>
      /// Gets or sets the run information.
      /// </summary>
      public string RunInfo { get; set; }

        /// <summary>
        /// Gets or sets the number of targets that were in the test
        /// </summary>
        public string Targets { get; set; }


        /// <summary>
        /// Sets the TestDate for printing
        /// </summary>
        [XmlIgnoreAttribute]
        public DateTime TestDateValue { set { TestDate = value.ToString(SettingsManager.Instance.DateTimeFormat, SettingsManager.Instance.GetCurrentCulture()); } }

        /// <summary>
        /// Gets the string that represents the company logo
        /// </summary>
        public string CompanyLogo { get; set; }

        /// <summary>
        /// Gets or sets the Title
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the path to the Logo image.
        /// </summary>
        public string LogoPath { get; set; }

      /// <summary>
      /// A helper method to determine the test run information string.
      /// </summary>
      /// <param name="document">The test document.</param>
      /// <exception cref="System.ArgumentNullException">document is null</exception>
      public void UpdateRunInformation(ITestDocument document)
      {
         if (document == null)
         {
            throw new ArgumentNullException("document");
         }

         // Stays "unidir" with RunInfo and Targets unset when TargetInfo is null.
         var direction = "unidir";
         if (document.Method.TargetInfo != null)
         {
            if (document.Method.TargetInfo.IsBidirectional)
            {
               direction = "bidir";
            }
            // Example: 5 runs, a sequence kind and bidirectional give "5 <kind> bidir".
            RunInfo = document.Method.TargetInfo.NumberOfRuns + " " + document.Method.TargetInfo.RunSequenceKind + " " + direction;
            Targets = document.Method.TargetInfo.NumberOfTargets + " " + document.Method.TargetInfo.TargetSequenceKind;
         }
      }
   }
}
