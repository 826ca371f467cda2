using System;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis
{
    #region Public Static Class Definitions

    /// @brief
    /// Defines static features that are used to calculate data analysis
    /// results from.
    ///
    /// Due to the ease of accessing static fields, static classes are not
    /// decorated with Data Contract attributes
    public static class AnalysisFeatureNames
    {
        #region Constant Field Definitions

        /// @ brief
        /// Feature to compare Overall Accuracy analysis against
        public const String OverallAccuracy = "OverallAccuracy";

        /// @ brief
        /// Feature to compare Overall Accuracy Reverse analysis against
        public const String OverallAccuracyReverse = "OverallAccuracy -";

        /// @ brief
        /// Feature to compare Overall Accuracy Forward analysis against
        public const String OverallAccuracyForward = "OverallAccuracy +";

        /// @ brief
        /// Feature to compare Systematic Deviation analysis against. Value has been given twice to maintain
        /// backwards compatibility with files generated with an event based PDI applet
        public const String SysDevE = "SysDevE";
        /// <summary>
        /// This is the second spelling of the Systematic Deviation key, kept alongside SysDevE.
        /// Lookups compare the literal text, not the constant name. The name can be changed freely,
        /// but changing the string stops it matching any name already stored with this spelling.
        /// Only the undirected form has this second spelling. The forward and reverse keys are
        /// built from "SysDevE" with " +" or " -" appended, never from "SysDevErrorE". Code that
        /// recognises both spellings must therefore map "SysDevErrorE" to the undirected result
        /// only. The other directional keys follow the same rule: a space, then "+" for forward or
        /// "-" for reverse. A new directional key that drops the space will not line up with the
        /// existing ones.
        /// </summary>
        public const String SysDevErrorE = "SysDevErrorE";

        /// @ brief
        /// Feature to compare Systematic Deviation Reverse analysis against
        public const String SysDeviationEReverse = "SysDevE -";

        /// @ brief
        /// Feature to compare Systematic Deviation Forward analysis against
        public const String SysDeviationEForward = "SysDevE +";

        /// @ brief
        /// Feature to compare Repeatability analysis against
        public const String RepeatabilityR = "RepeatabilityR";

        /// @ brief
        /// Feature to compare Repeatability Forward analysis against
        public const String RepeatabilityRForward = "RepeatabilityR +";

        /// @ brief
        /// Feature to compare Repeatability Reverse analysis against
        public const String RepeatabilityRReverse = "RepeatabilityR -";

        /// @ brief
        /// Feature to compare Reversal analysis against
        public const String Reversal = "LblReversal";

        /// <summary>
        /// Feature to compare Mean Reversal against
        /// </summary>
        public const String MeanReversal = "MeanReversal";

        /// <summary>
        /// Feature to compare Mean Deviation against
        /// </summary>
        public const String MeanDeviation = "MeanDeviation";

        /// <summary>
        /// Feature to compare Mean Error against
        /// </summary>
        public const String MeanError = "MeanError";

        #endregion Constant Field Definitions
    }

    /// <summary>
    /// Name of the OxyPlot Series
    /// </summary>
    public static class PlotSeriesNames
    {
        #region Public Constant Definitions

        /// <summary>
        /// Forward Series Name
        /// </summary>
        public const string ForwardStandardDeviations       =   "Forward Repeatability";

        /// <summary>
        /// Forward Series 2x Plot Name
        /// </summary>
        public const String ForwardStandardDeviationsX2     = "Forward Repeatability X2";

        /// <summary>
        /// Forward Series 4x Plot Name
        /// </summary>
        public const String ForwardStandardDeviationsX4     = "Forward Repeatability X4";

        /// <summary>
        /// Forward Series 3x Plot Name
        /// </summary>
        public const string ForwardStandardDeviationsX3     = "Forward Repeatability X3";

        /// <summary>
        /// Forward Series 6x Plot Name
        /// </summary>
        public const string ForwardStandardDeviationsX6     = "Forward Repeatability X6";

        /// <summary>
        /// Mean Plus 2 Forward Series
        /// </summary>
        public const string MeanPlus3StandardForward        =   "Mean Plus 2StdFw";

        /// <summary>
        /// Mean Minus 2 Forward Series
        /// </summary>
        public const string MeanMinus3StandardForward       =   "Mean Minus 2StdFw";

        /// <summary>
        /// Mean Plus 3X Forward Series
        /// </summary>
        public const string MeanPlus3XStandardForward       = "Mean Plus 3StdFw";

        /// <summary>
        /// Mean Minus 3X Forward Series
        /// </summary>
        public const string MeanMinus3XStandardForward      = "Mean Minus 3StdFw";

        /// <summary>
        /// Reverse Series Name
        /// </summary>
        public const string ReverseStandardDeviations       =   "Reverse Repeatability";

        /// <summary>
        /// Reverse Series 2x Plot Name
        /// </summary>
        public const String ReverseStandardDeviationsX2     = "Reverse Repeatability X2";

        /// <summary>
        /// Reverse Series 4x Plot Name
        /// </summary>
        public const String ReverseStandardDeviationsX4     = "Reverse Repeatability X4";

        /// <summary>
        /// Reverse Series 3x Plot Name
        /// </summary>
        public const string ReverseStandardDeviationsX3     = "Reverse Repeatability X3";

        /// <summary>
        /// Reverse Series 6x Plot Name
        /// </summary>
        public const string ReverseStandardDeviationsX6     = "Reverse Repeatability X6";

        /// <summary>
        /// Mean Plus 2 Reverse Series
        /// </summary>
        public const string MeanPlus3StandardReverse        =   "Mean Plus 2StdBw";

        /// <summary>
        /// Mean Minus 2 Reverse Series
        /// </summary>
        public const string MeanMinus3StandardReverse       =   "Mean Minus 2StdBw";

        /// <summary>
        /// Mean Plus 3X Reverse Series
        /// </summary>
        public const string MeanPlus3XStandardReverse       = "Mean Plus 3StdBw";

        /// <summary>
        /// Mean Minus 3X Reverse Series
        /// </summary>
        public const string MeanMinus3XStandardReverse      = "Mean Minus 3StdBw";

        /// <summary>
        /// Reversals Series
        /// </summary>
        public const string Reversals                       = "Reversals";
        
        /// <summary>
        /// Intermediate Results Series
        /// </summary>
        public const string IntermediateResults             = "2Sj+ + 2Sj- + |Bj|";
        
        /// <summary>
        /// Intermediate Results 3 Sigma Series
        /// </summary>
        public const string IntermediateResults3S           = "3Sj+ + 3Sj- + |Bj|";

        /// <summary>
        /// Repeatability Series
        /// </summary>
        public const string MeanDeviation                   = "Repeatability";

        /// <summary>
        /// Bidirectional Repeatability
        /// </summary>
        public const string BidirectionalRepeatability      = "Bidirectional Repeatability";

        /// <summary>
        /// Forward Mean Deviations Series
        /// </summary>
        public const string ForwardMeanDeviations           = "Fw Mean Deviations";

        /// <summary>
        /// Reverse Mean Deviations Series
        /// </summary>
        public const string ReverseMeanDeviations           = "Bw Mean Deviations";

        #endregion Public Constant Definitions
    }

    #endregion
}
