using System;
using Meltazo.Calibration.Tamhini.Model;

namespace CartoTestRepository.Services
{
	/// <summary>
	/// Part program input repository interface.
	/// </summary>
	public interface IPartProgramInputRepository 
	{ 
		/// <summary>
		/// Selects the part program input given the test id
		/// </summary>
		/// <param name="testId">
		/// The test id of the test document.
		/// </param>
		/// <returns>
		/// Part Program Input that corresponds to given parameters. It returns null if nothing is found.
		/// </returns>
		PartProgramInput Select(Guid testId); 
	}
}
