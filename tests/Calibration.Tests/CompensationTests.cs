using System;
using Meltazo.Calibration;
using Meltazo.Calibration.Compensation;
using Xunit;

namespace Calibration.Tests
{
  public class CompensationTests
  {
    private const double HeNeVacuumUm = 0.632991;

    [Fact]
    public void EdlenGivesTheAirWavelength()
    {
      var edlen = new Edlen(HeNeVacuumUm);
      // Water vapour pressure at 20 degC over water is about 2339 Pa.
      Assert.Equal(2339, Edlen.GetSaturatedWaterVaporPressure(20), 0);
      Assert.Equal(50, Edlen.GetHumidity(Edlen.GetPartialPressureOfWaterVapor(50, 20), 20), 9);

      // Standard air has a refractive index of about 1.000271 for a HeNe laser.
      double n = HeNeVacuumUm / edlen.NtpLambda;
      Assert.InRange(n, 1.000270, 1.000272);
      Assert.Equal(edlen.NtpLambda, edlen.CalculateFromPartialPressure(20, 101325, Edlen.GetPartialPressureOfWaterVapor(50, 20)), 12);
      // Higher pressure makes the air denser and the wavelength shorter; warmer air the reverse.
      Assert.True(edlen.Calculate(20, 102325, 50) < edlen.NtpLambda);
      Assert.True(edlen.Calculate(25, 101325, 50) > edlen.NtpLambda);
    }

    [Fact]
    public void MaterialExpansionFollowsTheTemperature()
    {
      var expansion = new MaterialExpansion(11.5, 25.0);
      Assert.Equal(57.5e-6, expansion.Reading.ValueOf, 12);
      Assert.True(expansion.Reading.Valid);

      expansion.MaterialTemperature = new Reading(18.0, false);
      Assert.Equal(-23e-6, expansion.Reading.ValueOf, 12);
      Assert.False(expansion.Reading.Valid);
      Assert.Contains(System.Environment.NewLine + "ExpansionCoefficient: 11.5", expansion.Reading.ToString());

      Assert.Equal(0, new MaterialExpansion().Reading.ValueOf);
      Assert.Throws<ArgumentNullException>(() => expansion.MaterialTemperature = null);
      Assert.Throws<ArgumentException>(() => new Reading(double.NaN, true));
    }
  }
}
