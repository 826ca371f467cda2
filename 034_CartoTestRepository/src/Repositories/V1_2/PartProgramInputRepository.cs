using System;
using System.Collections.Generic;
using System.Linq;
using CartoTestRepository.Services;
using Meltazo.Calibration.Tamhini.Model;
using TargetSequenceKind = Meltazo.Calibration.Tamhini.Model.TargetSequenceKind;

namespace CartoTestRepository.Repositories.V1_2
{
	/// <summary>
	/// Part Program Input Repository for accessing Carto Repository.
	/// </summary>
	public class PartProgramInputRepository : IPartProgramInputRepository
	{
		/// <summary>
		/// This field may be null or blank. In that case Select fills it in on first use and keeps
		/// it for later calls.
		/// </summary>
		private string m_connectionString;

		/// <summary>
		/// Initializes a new instance of the <see cref="PartProgramInputRepository"/> class.
		/// </summary>
		public PartProgramInputRepository()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PartProgramInputRepository"/> class using the specified connection string.
		/// </summary>
		/// <param name="connectionString">
		/// Connection string for carto repository
		/// </param>
		public PartProgramInputRepository(string connectionString)
		{
			m_connectionString = connectionString;
		}

		/// <summary>
		/// Gets the id representing the repository that is used to retrieve PartProgramInput.
		/// </summary>
		/// <value>
		/// Id representing the PartProgramInput repository used.
		/// </value>
		public string RepositoryId
		{
			// This fixed identifier names the schema version this repository reads.
			get { return "CartoTestRepository1.2"; }
		}

		/// <summary>
		/// Selects the part program input given the test id
		/// </summary>
		/// <param name="testId">
		/// The test id of the test document.
		/// </param>
		/// <returns>
		/// Part Program Input that corresponds to given parameters. It returns null if nothing is found.
		/// </returns>
		public PartProgramInput Select(Guid testId)
		{
			// Every failure returns null, whether it is a connection error, a missing test or
			// missing related data. Callers cannot tell "not found" apart from "failed".
			try
			{
				if (string.IsNullOrWhiteSpace(m_connectionString))
				{
					m_connectionString = ConnectionBuilder.CreateConnectionString();
				}

				Carto1_2DataContext carto = new Carto1_2DataContext(m_connectionString);

				// The filter is on the test method id reached through a test document. A method
				// with no test document is therefore never found, and FirstOrDefault then yields
				// null.
				TestMethod method = carto.TestDocuments.Where(t => t.TestMethod.Id == testId).Select(t => t.TestMethod).FirstOrDefault();

				// A null method makes Convert throw ArgumentNullException, which the catch below
				// turns into null.
				return Convert(method);
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Converts the TestMethod to PartProgramInput
		/// </summary>
		/// <param name="method">
		/// TestMethod.
		/// </param>
		/// <returns>
		/// PartProgramInput from given TestMethod Parameter.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// TestMethod cannot be null.
		/// </exception>
		private PartProgramInput Convert(TestMethod method)
		{
			// Convert has no fallback here, so the null check only works together with the catch
			// in Select.
			if (method == null)
			{
				throw new ArgumentNullException("method");
			}
			
			PartProgramInput partProgramInput = new PartProgramInput();

			partProgramInput.TargetPositions = new List<double>();

			// Set axis
			partProgramInput.AxisUnderTest = method.AxisDefinition.AxisName;

			// Overrun and dwell
			partProgramInput.Overrun = method.Overrun;
			// Both the axis definition and the trigger setting are nullable. If either is missing,
			// this throws a NullReferenceException, and Select returns null.
			partProgramInput.Dwell = method.TriggerSetting.TriggerDwell;

			partProgramInput.NumberOfRuns = method.NumberOfRuns;

			// Careful, MotionType is coded to be Linear only
			partProgramInput.MotionType = MotionType.Linear;

			partProgramInput.IsBidirectional = method.IsBidirectional;
			partProgramInput.TargetSequenceKind = this.GetTargetSequenceKind(method.TargetSequenceKind);
			
			// Set Target Positions
			foreach (var target in method.NominalTargets)
			{
				// The targets are added in the order the EntitySet yields them. No sort is applied
				// here.
				partProgramInput.TargetPositions.Add(target.Value);
			}


			// NOTE: Target Velocities is not recorded in the method, and as a result a constant value is used instead.
			partProgramInput.MovementType = MovementType.Absolute;   // Careful, MovementType is coded to be Absolute only

			partProgramInput.FeedrateUnit = FeedrateUnit.UnitsPerMinute;   // Careful, FeedrateUnit is coded to be UnitsPerMinute only

			return partProgramInput;
		}

		/// <summary>
		/// Gets the target sequence kind out of a string.
		/// </summary>
		/// <param name="targetSequenceKindString">
		/// Target sequence kind string.
		/// </param>
		/// <returns>
		/// The TargetSequenceKind from the Method.
		/// </returns>
		private TargetSequenceKind GetTargetSequenceKind(string targetSequenceKindString)
		{
			// Linear is the fallback for null or unrecognised text. Matching is exact and
			// case-sensitive, so "linear" also gives Linear.
			TargetSequenceKind targetSequenceKind = TargetSequenceKind.Linear;

			switch (targetSequenceKindString)
			{
				case "Linear" :
					targetSequenceKind = TargetSequenceKind.Linear;
					break;

				case "Pilgrim" :
					targetSequenceKind = TargetSequenceKind.Pilgrim;
					break;

				case "Pendulum" :
					targetSequenceKind = TargetSequenceKind.Pendulum;
					break;

				// The stored text contains a hyphen, while the enum member does not.
				case "ISO-10360" :
					targetSequenceKind = TargetSequenceKind.Iso10360;
					break;
			}

			return targetSequenceKind;
		}
	}
}
