namespace Meltazo.Calibration.Valrevia.Model.Test
{
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// TestMethod.
    /// </summary>
    public class TestMethod : ITestMethod, ICloneable
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="TestMethod"/> class.
        /// </summary>
        public TestMethod()
        {
            this.TriggerMethod = new TriggerMethod();
            // A placeholder name is used so Instrument is never null on a new method.
            this.Instrument = new TestInstrumentSettings("hello");
            this.HomePosition = new Dictionary<string, Measurement>();
            this.MoveVector = new List<double>();
        }

        #endregion Constructor

        /// <summary>
        /// Gets or sets the comments.
        /// </summary>
        /// <value>The comments.</value>        
        public IDictionary<string, string> Comments { get; set; }

        /// <summary>
        /// Gets or sets the dwell.
        /// </summary>
        /// <value>The dwell.</value>        
        public double Dwell { get; set; }

        /// <summary>
        /// Gets or sets the averaging period.
        /// </summary>
        /// <value>The averaging period.</value>        
        public Measurement AveragingPeriod { get; set; }

        /// <summary>
        /// Gets or sets the home position.
        /// </summary>
        /// <value>The home position.</value>        
        public IDictionary<string, Measurement> HomePosition { get; set; }

        /// <summary>
        /// Gets or sets the instrument.
        /// </summary>
        /// <value>The instrument.</value>        
        public TestInstrumentSettings Instrument { get; set; }

        /// <summary>
        /// Gets or sets the move vector.
        /// </summary>
        /// <value>The move vector.</value>        
        public IList<double> MoveVector { get; set; }

        /// <summary>
        /// Gets or sets the nominal feedrate.
        /// </summary>
        /// <value>The nominal feedrate.</value>        
        public Measurement NominalFeedrate { get; set; }

        /// <summary>
        /// Gets or sets the overrun.
        /// </summary>
        /// <value>The overrun.</value>        
        public Measurement Overrun { get; set; }

        /// <summary>
        /// Gets or sets the standard.
        /// </summary>
        /// <value>The standard.</value>        
        public StandardRecord Standard { get; set; }

        /// <summary>
        /// Gets or sets the target info.
        /// </summary>
        /// <value>The target info.</value>        
        public TargetInfo TargetInfo { get; set; }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        /// <value>The title.</value>        
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the trigger method.
        /// </summary>
        /// <value>The trigger method.</value>        
        public ITriggerMethod TriggerMethod { get; set; }

        /// <summary>
        /// Gets or sets the measurement mode.
        /// </summary>
        /// <value>The measurement mode.</value>        
        public MeasurementModes MeasurementMode { get; set; }

        /// <summary>
        /// Returns a new <see cref="T:System.Object" /> that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new <see cref="T:System.Object" /> that is a copy of this instance.
        /// </returns>
        public object Clone()
        {
            // MemberwiseClone copies the value settings such as Dwell and MeasurementMode, and the
            // reference members are replaced below.
            var clone = this.MemberwiseClone() as TestMethod;

            // Instrument, TargetInfo and Standard stay null in the clone when null in the source,
            // but TriggerMethod falls back to a fresh default instead.
            TestInstrumentSettings tempInstrument = null;
            TargetInfo tempTargetInfo = null;
            ITriggerMethod tempTriggerMethod = new TriggerMethod();
            StandardRecord tempStandard = null;

            IDictionary<string, Measurement> tempHomePosition = new Dictionary<string, Measurement>();
            IList<double> tempMoveVector = new List<double>();
            IDictionary<string, string> tempComment = new Dictionary<string, string>();

            if (this.Instrument != null)
            {
                tempInstrument = this.Instrument.Clone() as TestInstrumentSettings;
            }

            if (this.TargetInfo != null)
            {
                tempTargetInfo = this.TargetInfo.Clone() as TargetInfo;
            }

            if (this.TriggerMethod != null)
            {
                // The cast is to the concrete TriggerMethod, so any other ITriggerMethod
                // implementation gives null here.
                tempTriggerMethod = this.TriggerMethod.Clone() as TriggerMethod;
            }

            if (this.Standard != null)
            {
                tempStandard = this.Standard.Clone() as StandardRecord;
            }

            if (this.HomePosition != null)
            {                
                foreach (var location in this.HomePosition)
                {
                    // The home position values are copied as they are, without cloning.
                    tempHomePosition.Add(location.Key, location.Value);
                }
            }

            // Comments and MoveVector are never null in the clone, even when the source has them
            // null, as it does after the constructor for Comments.
            this.GetCloneMoveVectorsAndComments(tempMoveVector, tempComment);
            clone.Instrument = tempInstrument;
            clone.TargetInfo = tempTargetInfo;
            clone.TriggerMethod = tempTriggerMethod;
            clone.HomePosition = tempHomePosition;
            clone.MoveVector = tempMoveVector;
            clone.Standard = tempStandard;
            clone.Comments = tempComment;

            return clone;
        }

        private void GetCloneMoveVectorsAndComments(IList<double> clone_moveVector, IDictionary<string, string> clone_Comment)
        {
            if (this.MoveVector != null)
            {
                foreach (var vector in this.MoveVector)
                {
                    clone_moveVector.Add(vector);
                }
            }

            if (this.Comments != null)
            {
                foreach (var comment in this.Comments)
                {
                    clone_Comment.Add(comment.Key, comment.Value);
                }
            }
        }
    }
}
