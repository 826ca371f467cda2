/*
 * Groups the scanning calibration data a tool carries: a home deflection offset and two sets of
 * polynomial coefficients, which Empty fills from their own Empty factories.
 */
namespace Vallerix.Math.Geometry
{
  using System;
  using Vallerix.Cmm.Server.Devices.Interface;

  public struct TScanningParameters
  {
    public TOffset HomeDeflection;

    public tPolynomialCoefficients MachineCoefficients;

    public tPolynomialCoefficients PolynomialCoefficients;

    public static TScanningParameters Empty()
    {
      TScanningParameters result = new TScanningParameters();

      result.HomeDeflection = TOffset.Empty();
      result.MachineCoefficients = tPolynomialCoefficients.Empty();
      result.PolynomialCoefficients = tPolynomialCoefficients.Empty();

      return result;
    }
  }
}
