/*
 * Writes a calibration test to a text file of labelled sections (header, target data, flags,
 * instrument settings, user text, runs, deviations, equipment, environment), ending in "EOF::".
 * Write stores the test and channel name in fields, then ExportTest opens the file and calls each
 * section writer in a fixed order, all reading that stored test. The deviations section picks a
 * measurement mode from the channel name, and that mode later sets how many decimals each
 * deviation gets. Each deviation is written as one line per run and target, converted to
 * micrometres. The header, flags and deviation writers are virtual, so subclasses can replace
 * those sections.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.IO;
	using System.Linq;
	using System.Text;
	using Meltazo.Calibration;
    using Meltazo.Calibration.UnitService.Interface;
    using Meltazo.Calibration.Valrevia.Model.Constants;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Guard = Meltazo.Calibration.Valrevia.Model.Library.Guard;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

    public class RtlFileWriter : IFileWriter
	{
        /// <summary>
        /// Selects which channel's measurements are read from each run; null or empty means the
        /// first channel in each run's collection.
        /// </summary>
        private string m_channelName;
        private ITestDocument m_test;
        private IUnit m_deviationUnit;
        /// <summary>
        /// Set in WriteDeviations and read by WriteDeviation to choose the decimal count. If the
        /// channel name matches none of the three channel kinds, it keeps whatever value it already
        /// held.
        /// </summary>
        private MeasurementModes m_measurementMode;

        public RtlFileWriter(IUnitService unitService)
        {
            UnitService = unitService;

            // Every deviation written by WriteDeviation is converted to this unit before
            // formatting.
            DeviationUnit = UnitService.FindUnit("micrometres", "UT_LENGTH");
        }

        public string ChannelName 
        { 
            get => m_channelName; 
            set => m_channelName = value;
        }

        public ITestDocument Test 
        { 
            get => m_test; 
            set => m_test = value;
        }

        public IUnit DeviationUnit 
        { 
            get => m_deviationUnit; 
            protected set => m_deviationUnit = value; 
        }

        private IUnitService UnitService { get; set; }

        /// <summary>
        /// Entry point. The test and channel name must be stored before ExportTest runs, because
        /// every section writer reads them from the fields rather than from parameters.
        /// </summary>
        public void Write(Uri path, ITestDocument test, string channelName)
		{
			Guard.ArgumentNotNull(test, "test");

            m_test = test;
            ChannelName = channelName; 
			ExportTest(path.LocalPath, channelName);

        }

        /// <summary>
        /// Writes the deviations heading, sets m_measurementMode from the channel name, and then
        /// hands the forward and reverse runs to WriteDeviationsForAllRuns.
        /// </summary>
        public virtual void WriteDeviations(TextWriter tw)
		{
			tw.WriteLine();
			tw.WriteLine("DEVIATIONS::");
			tw.WriteLine("Run Target Data:");

			if (ChannelLibrary.IsAngularChannel(ChannelName))
			{
				m_measurementMode = MeasurementModes.Angular;
			}
			else if (ChannelLibrary.IsLinearChannel(ChannelName))
			{
				m_measurementMode = MeasurementModes.Linear;
			}
			else if (ChannelLibrary.IsStraightnessChannel(ChannelName))
			{
				m_measurementMode = MeasurementModes.StraightnessAny;
			}

			// Write the forward and backward runs
			IList<ITestRun> fwdRuns = m_test.Result.GetRuns(ApproachDirectionKind.Forward);
			IList<ITestRun> bwdRuns = m_test.Result.GetRuns(ApproachDirectionKind.Reverse);

            WriteDeviationsForAllRuns(tw, fwdRuns, bwdRuns);

            tw.WriteLine();
		}

        /// <summary>
        /// Bidirectional tests write real data for both half-runs. Unidirectional tests write one
        /// measured half-run and pad the other with zeros.
        /// </summary>
        public virtual void WriteDeviationsForAllRuns(TextWriter tw, IList<ITestRun> fwdRuns, IList<ITestRun> bwdRuns)
        {
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                WriteBidirectionalDeviations(tw, fwdRuns, bwdRuns);
            }
            else
            {
                WriteUnidirectionalDeviations(tw, fwdRuns, bwdRuns);
            }
        }

        /// <summary>
        /// Builds four space-separated tokens: always 0; 0 for bidirectional or 1 otherwise; always
        /// 2; and 2 when there is environment data or 0 otherwise. A unidirectional test with
        /// environment data gives "Flags: 0 1 2 2".
        /// </summary>
        public virtual void WriteFlags(TextWriter tw)
		{
			var flags = new StringBuilder();

			flags.Append("0 ");

			if (m_test.Method.TargetInfo.IsBidirectional)
			{
				flags.Append("0 ");
			}
			else
			{
				flags.Append("1 ");
			}

			flags.Append("2 ");

			// A null log counts as no environment data, as in WriteEnvironmentLog.
			if (m_test.Result.EnvironmentalLog != null && m_test.Result.EnvironmentalLog.Count > 0)
			{
				flags.Append("2");
			}
			else
			{
				flags.Append("0");
			}

			// The leading WriteLine also ends the last target line, because WriteTargets writes no
			// trailing newline.
			tw.WriteLine();
			tw.WriteLine("Flags: " + flags.ToString());
		}

		public virtual void WriteHeader(TextWriter tw)
		{
			tw.WriteLine("HEADER::");
			tw.WriteLine("File type: RTL");
			tw.WriteLine("Owner: Linear");
			tw.WriteLine("Version no: V" + m_test.SoftwareRecord.Version);
			tw.WriteLine();
		}

        /// <summary>
        /// Writes the missing direction of a unidirectional run as zero deviations, with target
        /// numbers counting down from targetCount to 1. For 3 targets and run 2 the lines are "2
        /// 3      0.0", then target 2, then target 1.
        /// </summary>
        private static void AddZeroPaddedHalfRun(TextWriter tw, int targetCount, int bwdRunIndex)
        {
            for (int i = targetCount - 1; i >= 0; --i)
            {
                tw.WriteLine((bwdRunIndex + "   ").Substring(0, 4) + ((i + 1) + "      ").Substring(0, 7) + "0.0");
            }
        }

        /// <summary>
        /// Only the first two targets decide the direction; see AreTargetsAscending.
        /// </summary>
        private void WriteBidirectionalDeviations(TextWriter tw, IList<ITestRun> fwdRuns, IList<ITestRun> bwdRuns)
        {
            if (AreTargetsAscending())
            {
                WriteAscendingBidirectionalDeviations(tw, fwdRuns, bwdRuns);
            }
            else
            {
                WriteDescendingBidirectionalDeviations(tw, fwdRuns, bwdRuns);
            }
        }

        /// <summary>
        /// For descending targets the backward run comes first and takes the odd number: run index
        /// 0 gives backward run 1 and forward run 2, and run index 1 gives 3 and 4. The forward
        /// half is walked from the last target to the first, but each line keeps that target's
        /// original 1-based number.
        /// </summary>
        private void WriteDescendingBidirectionalDeviations(TextWriter tw, IList<ITestRun> fwdRuns, IList<ITestRun> bwdRuns)
        {
            for (int r = 0; r < m_test.Method.TargetInfo.NumberOfRuns; ++r)
            {
                int fwdRunNumber = (r * 2) + 2;
                int bwdRunNumber = (r * 2) + 1;
                // Write the approach target data for the backward run
                WriteTargetRunDeviation(tw, bwdRuns, r, bwdRunNumber);

                for (int i = fwdRuns[r].ActualTargets.Count - 1; i >= 0; --i)
                {
                    IReading<Measurement> deviation;
                    // An empty channel name reads the first channel; otherwise the channel whose
                    // key equals ChannelName is read.
                    if (string.IsNullOrEmpty(ChannelName))
                    {
                        deviation = fwdRuns[r].ChannelMeasurements.First().Value[i].Value;
                    }
                    else
                    {
                        deviation = fwdRuns[r].ChannelMeasurements.FirstOrDefault(p => p.Key == ChannelName).Value[i].Value;
                    }

                    WriteDeviation(tw, deviation, fwdRunNumber, i + 1);
                }
            }
        }

        /// <summary>
        /// Mirror of the descending case: the forward run takes the odd number and is written first
        /// in target order, then the backward run is written from the last target down to the
        /// first.
        /// </summary>
        private void WriteAscendingBidirectionalDeviations(TextWriter tw, IList<ITestRun> fwdRuns, IList<ITestRun> bwdRuns)
        {
            for (int r = 0; r < m_test.Method.TargetInfo.NumberOfRuns; ++r)
            {
                int fwdRunNumber = (r * 2) + 1;
                int bwdRunNumber = (r * 2) + 2;
                // Write the approach target data for the forward run
                WriteTargetRunDeviation(tw, fwdRuns, r, fwdRunNumber);

                for (int i = bwdRuns[r].ActualTargets.Count - 1; i >= 0; --i)
                {
                    IReading<Measurement> deviation;
                    if (string.IsNullOrEmpty(ChannelName))
                    {
                        deviation = bwdRuns[r].ChannelMeasurements.First().Value[i].Value;
                    }
                    else
                    {
                        deviation = bwdRuns[r].ChannelMeasurements.FirstOrDefault(p => p.Key == ChannelName).Value[i].Value;
                    }

                    WriteDeviation(tw, deviation, bwdRunNumber, i + 1);
                }
            }
        }

        /// <summary>
        /// Formats one line as a 4-character run column, a target column and the value. Run 3,
        /// target 12 and value 1.5 give "3   " + "12     " + "1.5000000000". For a negative value
        /// the target column shrinks from 7 to 6 characters, so the minus sign takes the freed
        /// column and the numbers stay aligned.
        /// </summary>
        private void WriteDeviation(TextWriter tw, IReading<Measurement> deviation, int runNumber, int targetNumber)
        {
            if (deviation.Valid)
            {
                double value;
                int padValue = 7;
                var convertedDeviation = deviation.ValueOf.ToUnit(DeviationUnit);
                value = convertedDeviation.Quantity;

                // Pad value to account for negative sign
                if (value < 0)
                {
                    padValue = 6;
                }

                // With this setting, angular values get 4 decimals, linear 3 and straightness 2;
                // any other mode, or the setting being off, gets 10. The "en" culture keeps a dot
                // as the decimal separator whatever the machine locale.
                if (SettingsManager.Instance.UseWinAnalPrecision)
                {
                    if (m_measurementMode == MeasurementModes.Angular)
                    {
                        tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, padValue) + value.ToString("0.0000", CultureInfo.GetCultureInfo("en")));
                    }
                    else if (m_measurementMode == MeasurementModes.Linear)
                    {
                        tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, padValue) + value.ToString("0.000", CultureInfo.GetCultureInfo("en")));
                    }
                    else if (m_measurementMode == MeasurementModes.StraightnessAny)
                    {
                        tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, padValue) + value.ToString("0.00", CultureInfo.GetCultureInfo("en")));
                    }
                    else
                    {
                        tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, padValue) + value.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
                    }
                }
                else
                {
                    tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, padValue) + value.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
                }
            }
            else
            {
                // An invalid reading is written as the marker "-1e20" after a 6-wide target
                // column, and no unit conversion is done.
                tw.WriteLine((runNumber + "   ").Substring(0, 4) + (targetNumber + "      ").Substring(0, 6) + "-1e20");
            }
        }

        /// <summary>
        /// Compares only the first two targets, and only when there are more than two targets; with
        /// two or fewer targets the result is always ascending.
        /// </summary>
        private bool AreTargetsAscending()
        {
            var isAscending = true;
            var targets = m_test.Method.TargetInfo.Targets;
            if (targets.Count > 2)
            {
                if (targets[0].Quantity > targets[1].Quantity)
                {
                    isAscending = false;
                }
            }
            return isAscending;
        }

        /// <summary>
        /// Uses the forward runs when any exist; otherwise it uses the backward runs. Either way
        /// the measured data is numbered as the odd run and the zero-filled half as the even run.
        /// </summary>
        private void WriteUnidirectionalDeviations(TextWriter tw, IList<ITestRun> fwdRuns, IList<ITestRun> bwdRuns)
        {
            // If there's any fwdrun data
            IList<ITestRun> constructedRuns = bwdRuns;
            if (fwdRuns != null && fwdRuns.Count > 0)
            {
                constructedRuns = fwdRuns;
            }

            for (int r = 0; r < Test.Method.TargetInfo.NumberOfRuns; ++r)
            {
                int fwdRunNumber = (r * 2) + 1;
                int bwdRunNumber = (r * 2) + 2;
                // Write the approach target data for the forward run
                WriteTargetRunDeviation(tw, constructedRuns, r, fwdRunNumber);

                AddZeroPaddedHalfRun(tw, constructedRuns[r].ActualTargets.Count, bwdRunNumber);
            }
        }


        /// <summary>
        /// Writes one run's deviations in target order, numbering targets from 1, under the given
        /// run number.
        /// </summary>
        private void WriteTargetRunDeviation(TextWriter tw, IList<ITestRun> runs, int r, int runIndex)
        {
            for (int i = 0; i < runs[r].ActualTargets.Count; ++i)
            {
                IReading<Measurement> deviation;
                if (string.IsNullOrEmpty(ChannelName))
                {
                    deviation = runs[r].ChannelMeasurements.First().Value[i].Value;
                }
                else
                {
                    deviation = runs[r].ChannelMeasurements.FirstOrDefault(p => p.Key == ChannelName).Value[i].Value;
                }

                WriteDeviation(tw, deviation, runIndex, i + 1);
            }
        }

        /// <summary>
        /// The file is created or overwritten. The order of the calls below is the section order of
        /// the file. The finally block closes the writer even when a section throws, so the file is
        /// left holding the sections written up to that point.
        /// </summary>
        private void ExportTest(string path, string channelName)
		{
			// Quantity in mm
			IUnit millimetres = null;

			millimetres = UnitService.FindUnit("millimetres", "UT_LENGTH");

			TextWriter tw = new StreamWriter(path, false, Encoding.UTF8);
			try
			{
				this.WriteHeader(tw);
				this.WriteTargets(millimetres, tw);
				this.WriteFlags(tw);
				this.WriteTestParams(tw);
				this.WriteUserInfo(tw);
				this.WriteRuns(tw);
				this.WriteDeviations(tw);
				this.WriteEquipment(tw);
				this.WriteEnvironmentLog(tw, channelName);
				tw.WriteLine("EOF::");
			}
			finally
			{
				tw.Close();
			}
		}

		/// <summary>
		/// Maps environment log keys to their labels in the file. Any key not listed here,
		/// including an unknown one, is labelled "Mat temp 3".
		/// </summary>
		private string GetEnvSensorName(string key)
		{
			if (key.Equals("AirTemperature"))
			{
				return "Air temp";
			}

			if (key.Equals("AirPressure"))
			{
				return "Air press";
			}

			if (key.Equals("AirHumidity"))
			{
				return "Air humid";
			}

			if (key.Equals("MaterialTemperature1"))
			{
				return "Mat temp 1";
			}

			if (key.Equals("MaterialTemperature2"))
			{
				return "Mat temp 2";
			}

			if (key.Equals("CoeffOfExpansion"))
			{
				return "Exp coeff";
			}

			if (key.Equals("EnvironmentFactor"))
			{
				return "Env factor";
			}

			return "Mat temp 3";
		}

		/// <summary>
		/// The section is built in memory and written only when at least one sensor has readings. A
		/// log that has entries but no readings therefore adds nothing to the file.
		/// </summary>
		private void WriteEnvironmentLog(TextWriter tw, string channelName)
		{
			if (m_test.Result.EnvironmentalLog != null && m_test.Result.EnvironmentalLog.Count > 0)
			{
				bool readingsFound = false;
				StringBuilder envLog = new StringBuilder();

				envLog.AppendLine();
				envLog.AppendLine("ENVIRONMENT::");

				// Both times start as the test date and are replaced by the first and last
				// timestamps of each sensor with readings, so the last such sensor decides the
				// Date Time line.
				var startTime = m_test.Date;
				var endTime = m_test.Date;

				WriteEnvironmentalLogResult(channelName, ref readingsFound, envLog, ref startTime, ref endTime);

				// Without a CoeffOfExpansion parameter the coefficient is written as "0.0".
				var d = "0.0";
				if (m_test.Result.TestParameters.ContainsKey("CoeffOfExpansion"))
				{
					d = m_test.Result.GetParam<Measurement>("CoeffOfExpansion").Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en"));
				}

				envLog.AppendLine();
				envLog.Append("Exp coeff: ");
				envLog.Append(d + " " + d);
				envLog.Append(" 0");

				envLog.AppendLine();
				envLog.Append("Env factor: ");
				// Adding a double to a string uses the current culture, so this line gives "0 0"
				// followed by " 0".
				envLog.Append(0.0 + " " + 0.0);
				envLog.Append(" 0");

				envLog.AppendLine();
				envLog.Append("Date Time: ");
				envLog.Append("\"" + startTime.ToString("yyyy-MM-dd HH:mm:ss") + "\" \"" + endTime.ToString("yyyy-MM-dd HH:mm:ss") + "\"");
				envLog.AppendLine();

				if (readingsFound)
				{
					tw.WriteLine(envLog.ToString());
				}
			}
		}

		/// <summary>
		/// For each sensor this appends "label: startValue endValue flag", using the first and last
		/// readings. It sets readingsFound and the time range as described in WriteEnvironmentLog.
		/// </summary>
		private void WriteEnvironmentalLogResult(string channelName, ref bool readingsFound, 
											     StringBuilder envLog, ref DateTime startTime, ref DateTime endTime)
		{
            foreach (KeyValuePair<string, List<ChannelReading>> sensor in m_test.Result.EnvironmentalLog)
            {
                string envSensorName = GetEnvSensorName(sensor.Key);
                // Before the first sensor the builder holds only the section heading, which is 17
                // characters when the newline is "\r\n" (2 + 13 + 2). The first sensor therefore
                // continues that line, and each later sensor starts on a new line.
                if (envLog.Length > 17)
                {
                    envLog.AppendLine();
                }

                envLog.Append(envSensorName + ": ");

                if (sensor.Value.Count > 0)
                {

                    var startReading = sensor.Value.First();
                    var endReading = sensor.Value.Last();

                    startTime = startReading.TimeStamp;
                    endTime = endReading.TimeStamp;

                    // Render AirPressure in millibar for angular channels
                    if (sensor.Key == "AirPressure")
                    {
                        // For angular channels the pressure is converted to millibar and flagged
                        // 1. In every other case the stored quantity is written unconverted with
                        // flag 0.
                        if (ChannelLibrary.IsAngularChannel(channelName))
                        {
                            var unit = this.UnitService.FindUnit("millibar", "UT_PRESSURE");
                            envLog.Append(startReading.Value.ValueOf.ToUnit(unit).Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")) + " " + endReading.Value.ValueOf.ToUnit(unit).Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
                            envLog.Append(" 1");
                        }
                        else
                        {
                            envLog.Append(startReading.Value.ValueOf.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")) + " " + endReading.Value.ValueOf.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
                            envLog.Append(" 0");
                        }
                    }
                    else
                    {
                        envLog.Append(startReading.Value.ValueOf.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")) + " " + endReading.Value.ValueOf.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
                        envLog.Append(" 0");
                    }

                    readingsFound = true;
                }
            }
        }

		/// <summary>
		/// When there is no equipment list, only the heading and a blank line are written, with no
		/// ItemCount line. Items are numbered from 1, and calibration lines appear only for items
		/// that have calibration details.
		/// </summary>
		private void WriteEquipment(TextWriter tw)
		{
			tw.WriteLine();
			tw.WriteLine("EQUIPMENT::");

			if (m_test.Result.Equipment != null)
			{
				tw.WriteLine("ItemCount: " + m_test.Result.Equipment.Count);

				int itemNo = 1;
				foreach (EquipmentItem equipmentItem in m_test.Result.Equipment)
				{
					tw.WriteLine();
					tw.WriteLine("EQUIPMENT-ITEM(" + itemNo + ")::");
					tw.WriteLine("Kind: " + equipmentItem.Kind);
					tw.WriteLine("Manufacturer: " + equipmentItem.DeviceInfo.Manufacturer);
					tw.WriteLine("Model: " + equipmentItem.DeviceInfo.Model);
					tw.WriteLine("SerialNumber: " + equipmentItem.DeviceInfo.SerialNumber);

					if (equipmentItem.HasCalibrationDetails)
					{
						tw.WriteLine("CalibrationOrganization: " + equipmentItem.CalibrationInfo.Organization);
						tw.WriteLine("CalibrationDate: " + equipmentItem.CalibrationInfo.CalibrationDate.ToString("yyyy-MM-dd"));
						tw.WriteLine("CertificateNumber: " + equipmentItem.CalibrationInfo.CertificateNumber);
					}

					itemNo++;
				}
			}

			tw.WriteLine();
		}

		/// <summary>
		/// The file counts each approach direction as its own run, so a test with 3 runs writes
		/// "Run-count: 6".
		/// </summary>
		private void WriteRuns(TextWriter tw)
		{
			tw.WriteLine();
			tw.WriteLine("RUNS::");

			int numberOfRuns = m_test.Method.TargetInfo.NumberOfRuns;
			// Double number of runs for RTL files as has forward and reverse approach directions
			numberOfRuns = numberOfRuns * 2;
			tw.WriteLine("Run-count: " + numberOfRuns);
		}

		/// <summary>
		/// For ISO-10360 tests the target count and values come from the first run's actual
		/// targets, with a count of 0 when there are no runs. Other tests use the method's targets.
		/// Values are converted to millimetres, and a line break is written before every fifth
		/// value, so the list starts on the line after "Targets: " and each value is followed by a
		/// space.
		/// </summary>
		private void WriteTargets(IUnit millimetres, TextWriter tw)
		{
			// Write targets
			tw.WriteLine("TARGET DATA:: ");
			tw.WriteLine("Filetype: ISO");

			int targetCount;
			IList<Measurement> targets;

			if (m_test.Method.TargetInfo.TargetType == "ISO-10360")
			{
				int count = 0;
				if (m_test.Result.Runs.Count > 0)
				{
					count = m_test.Result.Runs.First().ActualTargets.Count;
				}

				tw.WriteLine("Target-count: " + count);
			}
			else
			{
				tw.WriteLine("Target-count: " + m_test.Method.TargetInfo.NumberOfTargets);
			}

			tw.Write("Targets: ");

			targetCount = m_test.Method.TargetInfo.NumberOfTargets;
			targets = m_test.Method.TargetInfo.Targets;
			if (m_test.Method.TargetInfo.TargetType == "ISO-10360" && m_test.Result.Runs.Count > 0)
			{
				targets = m_test.Result.Runs.First().ActualTargets;
				targetCount = targets.Count;
			}

			// Single Target Position
			if (m_test.Result.TestParameters.ContainsKey("SingleTargetPosition"))
			{
				int j = 0;
				var targetPos = (Measurement)m_test.Result.TestParameters["SingleTargetPosition"];

				var computedTarget = targetPos.ToUnit(millimetres);

				double convertedTarget = computedTarget.Quantity;
				while (j < m_test.Method.TargetInfo.NumberOfTargets)
				{
					if (j % 5 == 0)
					{
						tw.Write("\r\n");
					}

					if (SettingsManager.Instance.UseWinAnalPrecision)
					{
						tw.Write(convertedTarget.ToString("0.000000", CultureInfo.GetCultureInfo("en")) + " ");
					}
					else
					{
						tw.Write(convertedTarget.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")) + " ");
					}
					j++;
				}
			}
			else
			{
				for (int i = 0; i < targetCount; ++i)
				{
					if (i % 5 == 0)
					{
						tw.Write("\r\n");
					}

					if (SettingsManager.Instance.UseWinAnalPrecision)
					{
						var computedTarget = targets[i].ToUnit(millimetres);

						tw.Write(computedTarget.Quantity.ToString("0.000000", CultureInfo.GetCultureInfo("en")) + " ");
					}
					else
					{
						var computedTarget = targets[i].ToUnit(millimetres);

						tw.Write(computedTarget.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")) + " ");
					}
				}
			}
		}

		/// <summary>
		/// Overrun is written without unit conversion and only when it has a unit. The trigger
		/// lines appear only when the trigger method is a TriggerMethod instance; stability and
		/// width are written with their own string form.
		/// </summary>
		private void WriteTestParams(TextWriter tw)
		{
			tw.WriteLine();
			tw.WriteLine("INSTRUMENT-SETTINGS::");

			var overrun = m_test.Method.Overrun;
			if (overrun != null && overrun.Unit != null)
			{
				tw.WriteLine("Overrun: " + m_test.Method.Overrun.Quantity.ToString("0.0000000000", CultureInfo.GetCultureInfo("en")));
			}

			var triggerMethod = m_test.Method.TriggerMethod as TriggerMethod;
			if (triggerMethod != null)
			{
				tw.WriteLine("TriggerMode: " + m_test.Method.TriggerMethod.TriggerMode);

				var triggerStability = triggerMethod.TriggerStability;
				if (triggerStability != null && triggerStability.Unit != null)
				{
					tw.WriteLine("TriggerStability: " + triggerMethod.TriggerStability);
				}

				var triggerWidth = triggerMethod.TriggerWidth;
				if (triggerWidth != null && triggerWidth.Unit != null)
				{
					tw.WriteLine("TriggerWidth: " + triggerMethod.TriggerWidth);
				}

				tw.WriteLine("TriggerDwell: " + triggerMethod.TriggerDwell);

			}
		}

		/// <summary>
		/// Only the first axis under test is named. TestNotes is written only when the test has
		/// comments.
		/// </summary>
		private void WriteUserInfo(TextWriter tw)
		{
			tw.WriteLine();
			tw.WriteLine("USER-TEXT::");
			tw.WriteLine("Machine: " + m_test.AxesUnderTest.Machine.Name);
			tw.WriteLine("Serial No: " + m_test.AxesUnderTest.Machine.SerialNumber);
			tw.WriteLine("Date: " + m_test.Date.ToString("HH:mm MMM dd yy"));
			tw.WriteLine("By: " + m_test.Result.Operator);
			tw.WriteLine("Axis: " + m_test.AxesUnderTest.Axes[0].Name);
			tw.WriteLine("Location: " + m_test.AxesUnderTest.Machine.Location);
			tw.WriteLine("TITLE: " + m_test.Name);

			if (m_test.Comments.Count > 0)
			{
				tw.WriteLine("TestNotes: " + m_test.Comments["TestNotes"]);
			}
		}
	}
}
