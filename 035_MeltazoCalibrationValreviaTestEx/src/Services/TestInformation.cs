/*
 * Holds a test's summary data in a form XmlSerializer can read and write: plain strings for single
 * values, and lists of NameValuePair, EquipmentDetails or strings for grouped sections.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Services
{
    public class TestInformation
    {
        #region Properties

        public string ApplicationNameVersion { get; set; }

        /// <summary>
        /// XmlArray wraps the strings in one AxesConfiguration element. The XmlElement lists below
        /// have no wrapper element.
        /// </summary>
        [XmlArray("AxesConfiguration")]
        public List<string> AxesConfiguration { get; set; }

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        public string CompanyLogo { get; set; }

        /// <summary>
        /// With XmlElement on a list, each equipment entry is written as its own repeated element
        /// directly under the parent, not inside a container element.
        /// </summary>
        [XmlElement(Type = typeof(EquipmentDetails))]
        public List<EquipmentDetails> Equipments { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> InstrumentSettings { get; set; }

        public string LogoPath { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> MachineInformationList { get; set; }

        public string Name { get; set; }

        public string PrintDate { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> SoftwareInformation { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> TestInformationList { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> TestMethodList { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }

        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> TestParameters { get; set; }

        /// <summary>
        /// No element name is given, so each tag becomes its own repeated element named after the
        /// property, Tags.
        /// </summary>
        [XmlElement(Type = typeof(string))]
        public List<string> Tags { get; set; }

        public string TMTargetUnits { get; set; }

        #endregion Properties
    }
}
