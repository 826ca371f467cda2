/*
 * Holds the six keys under which the analysis stores its summary features in
 * AnalysisResult.Results and lists them in AnalysisFeatureList.
 */
namespace Meltazo.Calibration.Vdi3341.Analysis
{
   /// <summary>
   /// Analysis feature names in the VDI 3441 Plot
   /// </summary>
   [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1052:StaticHolderTypesShouldBeSealed")]
   public class FeatureNames
   {
      public const string MaxReversal = "MaximumReversal";
      public const string MaxScatter = "MaximumScatter";
      public const string MeanReversal = "MeanReversal";
      public const string MeanScatter = "MeanScatter";
      public const string PositionalDeviation = "PositionalDeviation";
      public const string PositionalUncertainty = "PositionalUncertainty";

      /// <summary>
      /// The private constructor stops instances from being created; only the constants are used.
      /// </summary>
      private FeatureNames()
      {
      }
   }
}
