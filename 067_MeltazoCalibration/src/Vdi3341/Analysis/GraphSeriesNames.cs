/*
 * Holds the fifteen keys of the analysis Series dictionary: the Fw and Bw mean and deviation names
 * carry the direction-0 and direction-1 arrays, while the positional scatter names carry the upper
 * and lower scatter limits.
 */
namespace Meltazo.Calibration.Vdi3341.Analysis
{
   /// <summary>
   /// Series names in the VDI3341 Plot
   /// </summary>
   [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1052:StaticHolderTypesShouldBeSealed")]
   public class GraphSeriesNames
   {
      public const string BwMeanAdd2S = "Bw Mean + 2s";
      public const string BwMeanAdd3S = "Bw Mean + 3s";
      public const string BwMeanDeviations = "Bw Mean deviations";
      public const string BwMeanSub2S = "Bw Mean - 2s";
      public const string BwMeanSub3S = "Bw Mean - 3s";
      /// <summary>
      /// Keys must stay distinct, since the series are added with Dictionary.Add, which throws on a
      /// duplicate.
      /// </summary>
      public const string BwPositionalScatter = "Reverse Positional Scatter";
      public const string BwStandardDeviations = "Bw Standard deviations";
      public const string FwMeanAdd2S = "Fw Mean + 2s";
      public const string FwMeanAdd3S = "Fw Mean + 3s";
      public const string FwMeanDeviations = "Fw Mean deviations";
      public const string FwMeanSub2S = "Fw Mean - 2s";
      public const string FwMeanSub3S = "Fw Mean - 3s";
      public const string FwPositionalScatter = "Forward Positional Scatter";
      public const string FwStandardDeviations = "Fw Standard deviations";
      public const string PositionalDeviations = "Positional Deviations";

      /// <summary>
      /// Private, so no instance is ever created.
      /// </summary>
      private GraphSeriesNames()
      {
      }
   }
}
