#region

using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

#endregion


namespace Meltazo.Calibration.Valrevia.Iso230.Part6.Printing
{
    /// <summary>
    ///     Print object model class for Parameters tests doe for each individual analysis
    /// </summary>
    public class TestInformation : BasePrintModel
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="TestInformation" /> class.
        /// </summary>
        public TestInformation()
        {
            // Only the environment list is created here. TestEquipment stays null until it is
            // assigned, so readers must allow for that.
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
        }

        /// <summary>
        ///     Gets or sets a value indicating whether [slope removed].
        /// </summary>
        /// <value> <c>true</c> if [slope removed]; otherwise, <c>false</c> . </value>
        public string SlopeRemoved { get; set; }

        /// <summary>
        ///     Gets or sets the name of the diagonal.
        /// </summary>
        /// <value> The name of the diagonal. </value>
        public string DiagonalName { get; set; }

        /// <summary>
        ///     Gets or sets the test equipments used.
        /// </summary>
        /// <value> The test equipments. </value>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        #region EnVIRONMENTAL CONDITIONS

        /// <summary>
        ///     Gets or sets the environment condition.
        /// </summary>
        /// <value> The environment condition. </value>
        [XmlElement(Type = typeof (TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        #endregion
    }
}
