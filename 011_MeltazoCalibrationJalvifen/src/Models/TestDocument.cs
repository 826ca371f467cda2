using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Models.XC;
using Meltazo.Calibration.Jalvifen.Models.XM60;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// The code test document.
    /// </summary>
    public class TestDocument : Identifiable
    {
        /// <summary>
        /// Creates a new instance of the TestDocument class.
        /// </summary>
        public TestDocument()
        {
            // All collections are created here and only have private setters, so they are never
            // null on a new instance.
            StartDate = DateTime.Now;
            Tags = new List<Tag>();
            Errors = new List<Error>();
            EnvironmentalLog = new List<EnvironmentalReading>();
            EquipmentList = new List<EquipmentItem>();
        }

        /// <summary>
        /// Encapsulates an array of position tags used to match metrology targets to performance errors.
        /// </summary>
        public IList<Tag> Tags { get; private set; }

        /// <summary>
        /// Encapsulates an array of performance errors for each target position specificed by the test method. 
        /// </summary>
        public IList<Error> Errors { get; private set; }

        /// <summary>
        /// Holds environmental readings taken during the test.
        /// </summary>
        public IList<EnvironmentalReading> EnvironmentalLog { get; private set; }

        /// <summary>
        /// Defines the metrology test to be performed.
        /// </summary>
        public TestMethod TestMethod { get; set; }

        /// <summary>
        /// The start data of the test.
        /// </summary>
        public DateTime StartDate { get; set; }

        /// <summary>
        /// The information pertaining to the test.
        /// </summary>
        public TestInfo TestInfo { get; set; }

        /// <summary>
        /// The equipment used to perform the test.
        /// </summary>
        public IList<EquipmentItem> EquipmentList { get; private set; }

        /// <summary>
        /// The software used to perform the test.
        /// </summary>
        public SoftwareRecord SoftwareRecord { get; set; }

        /// <summary>
        /// The definition of the machine used to perform the test.
        /// </summary>
        public MachineDefinition MachineDefinition { get; set; }

        /// <summary>
        /// The XM alignment record stored in the test document.
        /// </summary>
        public XM60AlignmentRecord AlignmentRecord { get; set; }

        /// <summary>
        /// The XM60 orientation record to be stored in the test document.
        /// </summary>
        public string OrientationRecord { get; set; }
    }
}
