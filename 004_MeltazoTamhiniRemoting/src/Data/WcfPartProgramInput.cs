using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;

namespace Meltazo.Tamhini.Remoting.Data
{
	/// <summary>
	/// Specifies a part program input.
	/// </summary>
	[DataContract]
	public class WcfPartProgramInput
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="WcfPartProgramInput"/> class.
		/// </summary>
		public WcfPartProgramInput()
		{
			// Runs only when the object is built in code. DataContract deserialization skips
			// constructors, so a client that leaves members out still gets null lists and zero or
			// null values, not these defaults.
			TargetPositions = new List<double>();
			// Default feedrate of 1000 for callers who build the object locally and do not set it.
			Feedrate = 1000;
			// Nullable, but defaults to false instead of null for locally built objects.
			ShowLineNumbers = false;
			// Default unit and device model strings; both are passed through unchanged to the
			// internal model.
			PartProgramUnit = "millimetres";
			DeviceModel = "XL-80";
			// Default sign detection move amount of 0.15, in whatever unit PartProgramUnit names.
			SignDetectionMovesAmount = 0.15;
			// Starts empty so Converter never copies a null list from a locally built object.
			SignDetectionAxes = new List<string>();
		}

		/// <summary>
		/// Part program ID.
		/// </summary>
		[DataMember]
		public string PartProgramId { get; set; }

		/// <summary>
		/// Gets or sets the feedrate.
		/// </summary>
		/// <value>The feedrate.</value>
		[DataMember]
		public int Feedrate { get; set; }

		/// <summary>
		/// Gets or sets the axis under test.
		/// </summary>
		/// <value>The axis under test.</value>
		[DataMember]
		public string AxisUnderTest { get; set; }

		/// <summary>
		/// Gets or sets the dwell.
		/// </summary>
		/// <value>The dwell.</value>
		[DataMember]
		public double Dwell { get; set; }

		/// <summary>
		/// Gets or sets the target positions.
		/// </summary>
		/// <value>The target positions.</value>
		[DataMember]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
		public List<double> TargetPositions { get; set; }

		/// <summary>
		/// Gets or sets the overrun.
		/// </summary>
		/// <value>The overrun.</value>
		[DataMember]
		public double Overrun { get; set; }

		/// <summary>
		/// Gets or sets the line number start.
		/// </summary>
		/// <value>The line number start.</value>
		[DataMember]
		public int? LineNumberStart { get; set; }

		/// <summary>
		/// Gets or sets the line number increment.
		/// </summary>
		/// <value>The line number increment.</value>
		[DataMember]
		public int? LineNumberIncrement { get; set; }

		/// <summary>
		/// Gets or sets the show line numbers.
		/// </summary>
		/// <value>The show line numbers.</value>
		[DataMember]
		public bool? ShowLineNumbers { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance is bidirectional.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is bidirectional; otherwise, <c>false</c>.
		/// </value>
		[DataMember]
		public bool IsBidirectional { get; set; }

		/// <summary>
		/// Gets or sets the target sequence kind.
		/// </summary>
		/// <value>The target sequence kind.</value>
		[DataMember]
		public WcfTargetSequenceKind TargetSequenceKind { get; set; }

		/// <summary>
		/// Gets or sets the number of runs.
		/// </summary>
		/// <value>The number of runs.</value>
		[DataMember]
		public int NumberOfRuns { get; set; }

		/// <summary>
		/// Gets or sets the part program unit.
		/// </summary>
		/// <value>The part program unit.</value>
		[DataMember]
		public string PartProgramUnit { get; set; }

		/// <summary>
		/// Gets or sets the device model.
		/// </summary>
		/// <value>The device model.</value>
		[DataMember]
		public string DeviceModel { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether [include automatic sign detection].
		/// </summary>
		/// <value>
		///     <c>true</c> if [include automatic sign detection]; otherwise, <c>false</c>.
		/// </value>
		[DataMember]
		public bool IncludeAutomaticSignDetection { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance includes warning text.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance includes warning text; otherwise, <c>false</c>.
		/// </value>
		[DataMember]
		public bool IncludeWarningText { get; set; }

		/// <summary>
		/// Gets or sets the sign detection moves amount.
		/// </summary>
		/// <value>
		/// The sign detection moves amount.
		/// </value>
		[DataMember]
		public double SignDetectionMovesAmount { get; set; }

		/// <summary>
		/// Gets or sets the sign detection axes.
		/// </summary>
		/// <value>
		/// The sign detection axes.
		/// </value>
		[DataMember]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
		public List<string> SignDetectionAxes { get; set; }

		/// <summary>
		/// Gets or sets the specification interface version.
		/// </summary>
		/// <value>The version.</value>
		[DataMember]
		public string Version { get; set; }
	}
}
