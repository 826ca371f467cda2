/*
 * Converts probe calibration tool data in both directions between the geometry struct
 * TCalibrationTool and the device-interface record tTool. Directions, tip offset and home
 * deflection are rebuilt component by component, and the tip radius, module type and coefficient
 * sets are copied across under differing names. The two ConvertFrom overloads are chosen by
 * argument type and map the same fields, so a tool converted one way and back holds the same
 * values.
 */
namespace Vallerix.Math.Geometry
{
  using System;
  using Vallerix.Cmm.Server.Devices.Interface;
  public struct TCalibrationTool
  {
    public CMM_PROBE_TYPE ModuleType;

    public TDirection PrimaryDirection;

    public TDirection SecondaryDirection;

    public TDirection TertiaryDirection;

    public TOffset Offset;

    public double TipRadius;

    public TScanningParameters Scanning;

    /// <summary>
    /// Fills the directions, offset and scanning parameters from their own Empty factories, with a
    /// zero tip radius and the default probe type.
    /// </summary>
    public static TCalibrationTool Empty()
    {
      TCalibrationTool result = new TCalibrationTool();

      result.ModuleType = default(CMM_PROBE_TYPE);
      result.PrimaryDirection = TDirection.Empty();
      result.SecondaryDirection = TDirection.Empty();
      result.Offset = TOffset.Empty();
      result.TipRadius = 0.0;
      result.Scanning = TScanningParameters.Empty();

      return result;
    }

    public static TCalibrationTool ConvertFrom(tTool tool)
    {
      // Starting from Empty gives Scanning initialised parameters, so the three scanning fields
      // below can be set one by one on this local value.
      TCalibrationTool result = TCalibrationTool.Empty();

      result.ModuleType = tool.ModuleType;
      result.PrimaryDirection = new TDirection(tool.PrimaryDirection.I, tool.PrimaryDirection.J, tool.PrimaryDirection.K);
      result.SecondaryDirection = new TDirection(tool.SecondaryDirection.I, tool.SecondaryDirection.J, tool.SecondaryDirection.K);
      result.TertiaryDirection = new TDirection(tool.TertiaryDirection.I, tool.TertiaryDirection.J, tool.TertiaryDirection.K);
      result.Offset = new TOffset(tool.Offset.I, tool.Offset.J, tool.Offset.K);
      result.TipRadius = tool.TipRadius;

      // The device's compensation matrix becomes the polynomial coefficients and its machine
      // matrix the machine coefficients, and the reverse overload maps them back the same way.
      result.Scanning.PolynomialCoefficients = tool.CompensationMatrix;
      result.Scanning.MachineCoefficients = tool.MachineMatrix;
      result.Scanning.HomeDeflection = new TOffset(tool.HomeOffset.I, tool.HomeOffset.J, tool.HomeOffset.K);

      return result;
    }

    public static tTool ConvertFrom(TCalibrationTool tool)
    {
      tTool result = new tTool();

      result.ModuleType = tool.ModuleType;
      result.PrimaryDirection = new tVector();
      result.PrimaryDirection.I = tool.PrimaryDirection.i;
      result.PrimaryDirection.J = tool.PrimaryDirection.j;
      result.PrimaryDirection.K = tool.PrimaryDirection.k;
      result.SecondaryDirection = new tVector();
      result.SecondaryDirection.I = tool.SecondaryDirection.i;
      result.SecondaryDirection.J = tool.SecondaryDirection.j;
      result.SecondaryDirection.K = tool.SecondaryDirection.k;
      result.TertiaryDirection = new tVector();
      result.TertiaryDirection.I = tool.TertiaryDirection.i;
      result.TertiaryDirection.J = tool.TertiaryDirection.j;
      result.TertiaryDirection.K = tool.TertiaryDirection.k;
      result.Offset = new tVector();
      // TOffset names its components x, y, z while tVector uses I, J, K, so x goes to I, y to J
      // and z to K.
      result.Offset.I = tool.Offset.x;
      result.Offset.J = tool.Offset.y;
      result.Offset.K = tool.Offset.z;
      result.TipRadius = tool.TipRadius;
      result.HomeOffset = new tVector();
      result.HomeOffset.I = tool.Scanning.HomeDeflection.x;
      result.HomeOffset.J = tool.Scanning.HomeDeflection.y;
      result.HomeOffset.K = tool.Scanning.HomeDeflection.z;
      result.MachineMatrix = tool.Scanning.MachineCoefficients;
      result.CompensationMatrix = tool.Scanning.PolynomialCoefficients;

      return result;
    }
  }
}
