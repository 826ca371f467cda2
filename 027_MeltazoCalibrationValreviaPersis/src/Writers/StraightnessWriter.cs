/*
 * Changes two sections of the file written by RtlFileWriter for straightness tests: the header
 * names the file type after the first axis and gives "Straight" as owner, and the flag values
 * differ. All other sections are inherited unchanged.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
	using Meltazo.Calibration.UnitService.Interface;
	using System;
	using System.Linq;
	using System.IO;
	using System.Text;
	using Meltazo.Calibration.Valrevia.Model.Interface;
	using Meltazo.Calibration.Valrevia.Model.Library;
	using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

	public class StraightnessWriter : RtlFileWriter
	{
		public StraightnessWriter(IUnitService unitService)
			: base(unitService)
		{
            UnitService = unitService;
		}

        private IUnitService UnitService { get; set; }

        /// <summary>
        /// Same layout as the base flags, but the third token is always 1 and environment data
        /// gives 1 instead of 2. A bidirectional test with environment data writes "Flags: 0 0 1
        /// 1".
        /// </summary>
        public override void WriteFlags(TextWriter tw)
		{
			var flags = new StringBuilder();

			flags.Append("0 ");

			if (Test.Method.TargetInfo.IsBidirectional)
			{
				flags.Append("0 ");
			}
			else
			{
				flags.Append("1 ");
			}

			flags.Append("1 ");

			if (Test.Result.EnvironmentalLog != null && Test.Result.EnvironmentalLog.Count > 0)
			{
				flags.Append("1");
			}
			else
			{
				flags.Append("0");
			}

			tw.WriteLine();
			tw.WriteLine("Flags: " + flags.ToString());
		}

		public override void WriteHeader(TextWriter tw)
		{
			// The file type is "st" followed by the first axis name, so axis "X" gives "stX".
			var fileType = "st" + Test.AxesUnderTest.Axes.First().Name;
			tw.WriteLine("HEADER::");

			tw.WriteLine("File type: " + fileType);
			tw.WriteLine("Owner: Straight");
			tw.WriteLine("Version no: V" + Test.SoftwareRecord.Version);
			tw.WriteLine();
		}
	}
}
