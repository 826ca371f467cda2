namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;

    /// <summary>Class TestSummary.</summary>
    /// <seealso cref="System.ComponentModel.INotifyPropertyChanged" />
    public class TestSummary : System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>The axis name</summary>
        private String m_axisName;

        /// <summary>The channel name.</summary>
        private String m_channelName;

        /// <summary>The first target</summary>
        private double m_firstTarget;

        /// <summary>The interval</summary>
        private double m_interval;

        /// <summary>Whether the test was bidirectional or not.</summary>
        private bool m_isBidirectional;

        /// <summary>The last target</summary>
        private double m_lastTarget;

        /// <summary>The machine name.</summary>
        private String m_machineName;

        /// <summary>The measurement mode.</summary>
        private MeasurementMode m_measurementMode;

        /// <summary>The start date.</summary>
        private DateTime m_startDate;

        /// <summary>The target sequence kind.</summary>
        private String m_targetSequenceKind;

        /// <summary>The trigger mode.</summary>
        private String m_triggerMode;

        /// <summary>The instrument serial number.</summary>
        private string m_serialNumber;

        /// <summary>The material temperature is fixed flag.</summary>
        private bool m_isMaterialTemperatureFixed;

        /// <summary>The fixed material temperature.</summary>
        private double m_fixedMaterialTemperature;

        /// <summary>The number of runs on error data.</summary>
        private int m_numberOfRuns;

        /// <summary>The targets are random flag.</summary>
        private bool m_randomTargets;

        /// <summary>Initializes a new instance of the <see cref="TestSummary" /> class.</summary>
        public TestSummary()
        {
        }

        /// <summary>Occurs when a property value changes.</summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>Gets or sets the name of the axis.</summary>
        /// <value>
        /// The name of the axis.
        /// </value>
        public String AxisName
        {
            get
            {
                return this.m_axisName;
            }

            set
            {
                // Each setter except Interval and NumberOfRuns raises PropertyChanged with the
                // property name, so bound views update.
                this.m_axisName = value;
                this.RaisePropertyChanged("AxisName");
            }
        }

        /// <summary>Gets or sets the name of the channel.</summary>
        /// <value>
        /// The name of the channel.
        /// </value>
        public String ChannelName
        {
            get
            {
                return this.m_channelName;
            }

            set
            {
                this.m_channelName = value;
                this.RaisePropertyChanged("ChannelName");
            }
        }

        /// <summary>Gets or sets the first target.</summary>
        /// <value>
        /// The first target.
        /// </value>
        public Double FirstTarget
        {
            get
            {
                return this.m_firstTarget;
            }

            set
            {
                this.m_firstTarget = value;
                this.RaisePropertyChanged("FirstTarget");
            }
        }

        /// <summary>Gets or sets the id.</summary>
        /// <value>
        /// The id.
        /// </value>
        public Guid Id { get; set; }

        /// <summary>Gets or sets the interval.</summary>
        /// <value>
        /// The interval.
        /// </value>
        public Double Interval
        {
            get
            {
                return this.m_interval;
            }

            set
            {
                // This setter raises no change notification, so bound views do not refresh when
                // only the interval changes.
                this.m_interval = value;
            }
        }

        /// <summary>Gets or sets a value indicating whether this instance is bidirectional.</summary>
        /// <value>
        /// <c>true</c> if this instance is bidirectional; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsBidirectional
        {
            get
            {
                return this.m_isBidirectional;
            }

            set
            {
                this.m_isBidirectional = value;
                this.RaisePropertyChanged("IsBidirectional");
            }
        }

        /// <summary>Gets or sets the last target.</summary>
        /// <value>
        /// The last target.
        /// </value>
        public Double LastTarget
        {
            get
            {
                return this.m_lastTarget;
            }

            set
            {
                this.m_lastTarget = value;
                this.RaisePropertyChanged("LastTarget");
            }
        }

        /// <summary>Gets or sets the name of the machine.</summary>
        /// <value>
        /// The name of the machine.
        /// </value>
        public String MachineName
        {
            get
            {
                return this.m_machineName;
            }

            set
            {
                this.m_machineName = value;
                this.RaisePropertyChanged("MachineName");
            }
        }

        /// <summary>Gets or sets the measurement mode.</summary>
        /// <value>
        /// The measurement mode.
        /// </value>
        public MeasurementMode MeasurementMode
        {
            get
            {
                return this.m_measurementMode;
            }

            set
            {
                this.m_measurementMode = value;
                this.RaisePropertyChanged("MeasurementMode");
            }
        }

        /// <summary>Gets or sets the start date.</summary>
        /// <value>
        /// The start date.
        /// </value>
        public DateTime StartDate
        {
            get
            {
                return this.m_startDate;
            }

            set
            {
                this.m_startDate = value;
                this.RaisePropertyChanged("StartDate");
            }
        }

        /// <summary>Gets or sets the target sequence kind.</summary>
        /// <value>
        /// The target sequence kind.
        /// </value>
        public String TargetSequenceKind
        {
            get
            {
                return this.m_targetSequenceKind;
            }

            set
            {
                this.m_targetSequenceKind = value;
                this.RaisePropertyChanged("TargetSequenceKind");
            }
        }

        /// <summary>Gets or sets the trigger mode.</summary>
        /// <value>
        /// The trigger mode.
        /// </value>
        public String TriggerMode
        {
            get
            {
                return this.m_triggerMode;
            }

            set
            {
                this.m_triggerMode = value;
                this.RaisePropertyChanged("TriggerMode");
            }
        }

        /// <summary>Gets or sets the serial number.</summary>
        /// <value>
        /// The instrument serial number of the measuring device.
        /// </value>
        public String SerialNumber
        {
            get
            {
                return this.m_serialNumber;
            }

            set
            {
                this.m_serialNumber = value;
                this.RaisePropertyChanged("SerialNumber");
            }
        }

        /// <summary>Gets or sets a value indicating whether the material temperature is fixed.</summary>
        /// <value><c>true</c> if the material temperature is fixed, otherwise it is <c>false</c></value>
        public bool IsMaterialTemperatureFixed
        {
            get
            {
                return this.m_isMaterialTemperatureFixed;
            }

            set
            {
                this.m_isMaterialTemperatureFixed = value;
                this.RaisePropertyChanged("IsMaterialTemperatureFixed");
            }
        }

        /// <summary>Gets or sets the fixed material temperature.</summary>
        /// <value>The fixed material temperature.</value>
        public double FixedMaterialTemperature
        {
            get
            {
                return this.m_fixedMaterialTemperature;
            }

            set
            {
                this.m_fixedMaterialTemperature = value;
                this.RaisePropertyChanged("FixedMaterialTemperature");
            }
        }

        /// <summary>Gets or sets the number of error runs.</summary>
        /// <value>The error data number of runs.</value>
        public int NumberOfRuns
        {
            get
            {
                return this.m_numberOfRuns;
            }

            set
            {
                // Like Interval, this setter raises no change notification.
                this.m_numberOfRuns = value;
            }
        }

        /// <summary>Gets or sets a value indicating whether the targets are random.</summary>
        /// <value>The random targets.</value>
        public bool RandomTargets
        {
            get
            {
                return this.m_randomTargets;
            }

            set
            {
                this.m_randomTargets = value;
                this.RaisePropertyChanged("RandomTargets");
            }
        }

        /// <summary>Raises the property changed.</summary>
        /// <param name="method">The method.</param>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName] String method = "")
        {
            // Without the null check, raising the event with no subscribers would throw a
            // NullReferenceException.
            if (this.PropertyChanged != null)
            {
                // With no explicit name, CallerMemberName supplies the calling member's name;
                // setters here pass the name directly.
                this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(method));
            }
        }
    }
}
