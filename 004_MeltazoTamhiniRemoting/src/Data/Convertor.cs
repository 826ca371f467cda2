using System;

using SbppGenerateModel = Meltazo.Calibration.Tamhini.Model;

namespace Meltazo.Tamhini.Remoting.Data
{
	/// <summary>
	/// Convert WCF part program input object to internals one.
	/// </summary>
	public static class Converter
	{
		/// <summary>
		/// Converts the WCF object to internals one.
		/// </summary>
		/// <param name="input">A WCF object to convert.</param>
		/// <returns>The internal object.</returns>
		public static SbppGenerateModel.PartProgramInput Convert(WcfPartProgramInput input)
		{
			if (input == null)
			{
				// Guards the many property reads below; a null input would otherwise throw
				// NullReferenceException.
				throw new ArgumentNullException("input");
			}

			// Values are copied field by field; the two lists are assigned by reference, so the
			// internal object shares them with the WCF input.
			return new SbppGenerateModel.PartProgramInput
				   {
						PartProgramId                = input.PartProgramId,
						Feedrate                     = input.Feedrate,
						AxisUnderTest                = input.AxisUnderTest,
						Dwell                        = input.Dwell,
						Overrun                      = input.Overrun,
						LineNumberStart              = input.LineNumberStart,
						LineNumberIncrement          = input.LineNumberIncrement,
						ShowLineNumbers              = input.ShowLineNumbers,
						IsBidirectional              = input.IsBidirectional,
						NumberOfRuns                 = input.NumberOfRuns,
						PartProgramUnit              = input.PartProgramUnit,
						DeviceModel                  = input.DeviceModel,
						IncludeAutomaticSignDetection= input.IncludeAutomaticSignDetection,
						IncludeWarningText           = input.IncludeWarningText,
						SignDetectionMovesAmount     = input.SignDetectionMovesAmount,

						TargetSequenceKind   = (SbppGenerateModel.TargetSequenceKind)Enum.Parse(typeof(SbppGenerateModel.TargetSequenceKind), 
																								input.TargetSequenceKind.ToString()),
						TargetPositions      = input.TargetPositions,
						SignDetectionAxes    = input.SignDetectionAxes,
				   };
		}   
	}

	/// <summary>
	/// Contains controller definition.
	/// </summary>
	[System.Runtime.Serialization.DataContractAttribute()]
	public class WcfControllerDefinition
	{
		/// <summary>
		/// Name of the controller.
		/// </summary>
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string ControllerName { get; set; }

		/// <summary>
		/// File extension.
		/// </summary>
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string FileExtension { get; set; }

		/// <summary>
		/// Preferred character encoding.
		/// </summary>
		[System.Runtime.Serialization.DataMemberAttribute()]
		public string PreferredEncoding { get; set; }
	}
}
