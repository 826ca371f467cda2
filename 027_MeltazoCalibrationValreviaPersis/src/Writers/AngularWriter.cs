using System;
using System.IO;
using System.Text;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
	public class AngularWriter : RtlFileWriter
	{
		public AngularWriter(IUnitService unitService) : base(unitService)
		{
			UnitService = unitService;
			// Angular deviations are written in milliradians.
			DeviationUnit = UnitService.FindUnit("milliradians", "UT_ANGLE");
		}

		private IUnitService UnitService { get; set; }

		/// <summary>
		/// Writes 'Flags' lines in header in .RTA files
		/// </summary>
		/// <param name="tw">TextWriter on which Flags are to be written</param>
		/// <remarks>Overrides the Standard RtlFileWriter method, and gives flags specific to 'Angular' file type)
		/// From a number of examples of RTA files it seems that the second entry in the line is a flag that signifies
		/// whether the track is unidirectional or bidirectional.  If it's bidirectional, the flag is '0' and if it's 
		/// unidirectional the flag is '1'</remarks>
		public override void WriteFlags(TextWriter tw)
		{
			StringBuilder s = new StringBuilder();
			// Second flag: 0 for bidirectional, 1 for unidirectional; the last is 2 when an
			// environmental log exists, else 0. Example: unidirectional without log gives "0 1 2
			// 0".
			s.Append("0 ");
			if (Test.Method.TargetInfo.IsBidirectional)
				s.Append("0 ");
			else
				s.Append("1 ");
			s.Append("2 ");
			if (Test.Result.EnvironmentalLog != null && Test.Result.EnvironmentalLog.Count > 0)
				s.Append("2");
			else
				s.Append("0");
			// A blank line is written before the Flags line.
			tw.WriteLine();
			tw.WriteLine("Flags: " + s.ToString());
		}

		/// <summary>
		/// Writes the header for angular (.RTA) files
		/// </summary>
		/// <param name="tw">TextWriter on which data is to be written</param>
		/// <remarks>Defaulted to write the header as given in the example file.</remarks>
		public override void WriteHeader(TextWriter tw)
		{
			tw.WriteLine("HEADER::");
			tw.WriteLine("File type: RTA");
			tw.WriteLine("Owner: Angle");
			tw.WriteLine("Version no: V" + Test.SoftwareRecord.Version);
			tw.WriteLine();
		}
	}
}
