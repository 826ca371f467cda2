/*
 * Builds OxyPlot graph models for one channel of an ISO 230-2:1988 test on top of a base plot view
 * model. The static factories construct an instance and call Initialize, passing false for the
 * single plot and true for the triplet, and dispose the instance if that throws. RenderPlot only
 * sets series names before handing off to the base renderer. RenderTripletPlot builds three
 * stacked panels: mean deviations, reversal values and repeatability bands. Its helpers fill the
 * series target by target from the analysis service and widen the shared AxisMin and AxisMax,
 * which FindMaxValueInAllThreeGraphs then applies to all three Y axes, so it must run after every
 * series is filled.
 */
using OxyPlot;
using OxyPlot.Annotations;
using OxyPlot.Axes;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;
using System;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.ViewModel
{
    /// <summary>
    /// The constructor is private, so instances come only from the Create1988 factories, which also
    /// run Initialize.
    /// </summary>
    public class PlotViewModel : ViewModels.PlotViewModel
    {
        #region Private Members

        /// <summary>
        /// Supplies the localized labels for the reversal series in the triplet plot.
        /// </summary>
        private IStringService m_stringService;
        /// <summary>
        /// Multiplier shown in the band series names: 3 gives "M±3σ (+)" and "M±3σ (-)".
        /// </summary>
        private int m_stdDevFactor = 3;

        #endregion Private Members

        #region Constructors

        /// <summary>
        /// The arguments reach the base constructor in a different order: triplet, then the factor,
        /// then the string service.
        /// </summary>
        private PlotViewModel(ITestDocument test, string channelName, IAnalysisService isoPlot, Microsoft.Practices.Prism.PubSubEvents.IEventAggregator evtAggregator, IStringService stringService, bool triplet = false, int stdDevFactor = 3)
            : base(test, channelName, isoPlot, evtAggregator, triplet, (stdDevFactor), stringService)
        {
            m_stringService = stringService;
        }
        #endregion Constructors

        #region Public Members

        #region ISO 230-2:1988 Methods

        /// <summary>
        /// Creates a Graph plot for ISO 230-2:1988 Test and initializes its properties
        /// </summary>
        /// <param name="test">The Test Document</param>
        /// <param name="channelName">The name of the channel for which to create the graph model</param>
        /// <param name="isoPlot">Reference to Analysis Service Class</param>
        /// <param name="eventAggregator"></param>
        /// <param name="triplet">True if it's a triplet plot</param>
        /// <param name="standardDeviationFactor">k factor used to multiple repeatability equation</param>
        /// <returns>Return the plt view model</returns>
        public static PlotViewModel Create1988GraphPlot(ITestDocument test, string channelName, IAnalysisService isoPlot, Microsoft.Practices.Prism.PubSubEvents.IEventAggregator eventAggregator, IStringService stringService, bool triplet = false, int standardDeviationFactor = 3)
        {
            var viewModel =
                new PlotViewModel(test, channelName, isoPlot, eventAggregator, stringService, triplet, standardDeviationFactor);

            // If Initialize throws, the half-built instance is disposed before the exception is
            // rethrown, so a caller never receives a partly initialized view model.
            try
            {
                viewModel.Initialize(false);
                return viewModel;
            }
            catch (Exception)
            {
                viewModel?.Dispose(true);
                // A bare throw keeps the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Creates a triplet Graph plot for ISO 230-2:1988 Test and initializes its properties
        /// </summary>
        /// <param name="test">The Test Document</param>
        /// <param name="channelName">The name of the channel for which to create the triplet Graph model</param>
        /// <param name="isoPlot">Reference to Analysis Service Class</param>
        /// <param name="eventAggregator"></param>
        /// <param name="triplet">True if it's a triplet plot</param>
        /// <param name="standardDeviationFactor">k factor used to multiple repeatability equation</param>
        /// <returns>Return the plt view model</returns>
        public static PlotViewModel Create1988Triplet(ITestDocument test, string channelName, IAnalysisService isoPlot, Microsoft.Practices.Prism.PubSubEvents.IEventAggregator eventAggregator, IStringService stringService, bool triplet = false, int standardDeviationFactor = 3)
        {
            var viewModel =
                new PlotViewModel(test, channelName, isoPlot, eventAggregator, stringService, triplet, standardDeviationFactor);

            try
            {
                // Passes true to Initialize, unlike Create1988GraphPlot; the triplet argument is
                // forwarded separately to the constructor.
                viewModel.Initialize(true);
                return viewModel;
            }
            catch (Exception)
            {
                viewModel?.Dispose(true);
                throw;
            }
        }
        #endregion ISO 230-2:1988 Methods
        #endregion Public Members

        #region Private Members

        /// <summary>
        /// Creates the graph model for ISO 230-2:1988
        /// </summary>
        protected override void RenderPlot()
        {
            var plotTitle = ErrorLabel;
            // Set before base.RenderPlot runs, so the names are already in place when the base
            // renderer builds its series.
            ForwardStdDevPlotName = "M±" + m_stdDevFactor + "σ (+)";
            ReverseStdDevPlotName = "M±" + m_stdDevFactor + "σ (-)";
            CombinedPlotName = plotTitle;

            base.RenderPlot();

        }

        protected override void RenderTripletPlot()
        {
            // Starting from the opposite extremes means the first value compared replaces each
            // limit, and every helper below can only widen the range.
            AxisMax = Double.MinValue;
            AxisMin = Double.MaxValue;

            // Reversal and the two approach directions need a bidirectional target set; otherwise
            // the single plot is drawn instead.
            if (!Test.Method.TargetInfo.IsBidirectional)
            {
                RenderPlot();
                return;
            }

            IUnit channelUnits = ChannelUnit;
            // These strings are both the axis keys that series bind to and the axis titles.
            var bidirRepeatability = "R";
            var meanUnidirDeviation = "M";
            var reversalAxis = "B";

            var graphSpecs = new GraphUnitSpecs(TargetUnit.Symbol, TargetResolution, channelUnits.Symbol, MeasurementResolution);

            // A new graph control is built on every render, so nothing from an earlier render
            // carries over.
            GraphModel = new GraphControlViewModel(CurCulture, EventAggregator);
            GraphModel.Reset();
            // The title falls back to an empty string when decoding the channel name yields null.
            GraphModel.GraphData = new PlotModel { Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName) ?? "" };

            GraphModel.AddXAxis(AxisPositionLabel, TargetUnit.Symbol, "X", AxisPosition.Bottom, true);
            // The three Y axes split the height into bands: mean 0.68 to 1.0 at the top, reversal
            // 0.35 to 0.66 in the middle, repeatability 0.0 to 0.33 at the bottom.
            // FindMaxValueInAllThreeGraphs later addresses them as YAxes[0] to [2].
            GraphModel.AddYAxis(meanUnidirDeviation, channelUnits.Symbol, meanUnidirDeviation, AxisPosition.Left, true, 0.68, 1.0, 20);
            GraphModel.AddYAxis(reversalAxis, channelUnits.Symbol, reversalAxis, AxisPosition.Left, true, 0.35, 0.66, 20);
            GraphModel.AddYAxis(bidirRepeatability, channelUnits.Symbol, bidirRepeatability, AxisPosition.Left, true, 0.0, 0.33, 20);

            var bandPlotNameFwd = ForwardStdDevPlotName;
            var bandPlotNameRev = ReverseStdDevPlotName;

            // Both σ bands go on the bottom repeatability axis, while the mean lines go on the top
            // axis.
            var fwdBand = CreateBandFwd(bidirRepeatability, ref graphSpecs, bandPlotNameFwd);
            var revBand = CreateBandBw(bidirRepeatability, ref graphSpecs, bandPlotNameRev);

            var meanFwd = GraphFactory.CreateSimpleLineSeries(OxyColors.DodgerBlue, ForwardMeanLabel, graphSpecs);
            meanFwd.YAxisKey = meanUnidirDeviation;
            var meanRev = GraphFactory.CreateSimpleLineSeries(OxyColors.Green, ReverseMeanLabel, graphSpecs);
            meanRev.YAxisKey = meanUnidirDeviation;

            var reversalSeries = GraphFactory.CreateSimpleLineSeries(OxyColors.OrangeRed, m_stringService.GetSettingsCultureString("LblReversal"), graphSpecs);
            reversalSeries.YAxisKey = reversalAxis;
            var meanRevSeries = GraphFactory.CreateSimpleLineSeries(OxyColors.Red, m_stringService.GetSettingsCultureString("MeanRev"), graphSpecs);
            meanRevSeries.YAxisKey = reversalAxis;
            // The dash separates the flat mean reversal line from the per-target reversal line on
            // the same axis.
            meanRevSeries.LineStyle = LineStyle.Dash;

            // These calls must come before FindMaxValueInAllThreeGraphs, because they are what
            // grow AxisMin and AxisMax.
            AddStatisticsToGraphModel(ApproachDirectionKind.Forward, fwdBand, meanFwd);
            AddStatisticsToGraphModel(ApproachDirectionKind.Reverse, revBand, meanRev);

            AddReversalStatisticsToGraphModel(reversalSeries, meanRevSeries);
            FindMaxValueInAllThreeGraphs();

            // The zero-point lines are drawn only when the test stores that parameter;
            // AddAnnotations reads it without a further check.
            if (Test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                AddAnnotations(bidirRepeatability, meanUnidirDeviation, reversalAxis);
            }

            GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Alpha 40 of 255 makes the fill mostly transparent, so the forward band stays visible
        /// where the two bands overlap.
        /// </summary>
        private static LonsbroughAreaSeries CreateBandBw(string bidirRepeatability, ref GraphUnitSpecs graphSpecs, string reversePlotName)
        {
            var revBand = GraphFactory.CreateAreaSeries(reversePlotName, OxyColors.Gray, OxyColors.Green, "X", bidirRepeatability, graphSpecs, 120);
            revBand.Color = OxyColor.FromAColor(40, OxyColors.Gray);
            revBand.YAxisKey = bidirRepeatability;
            return revBand;
        }

        private static LonsbroughAreaSeries CreateBandFwd(string bidirRepeatability, ref GraphUnitSpecs graphSpecs, string forwardPlotName)
        {
            var fwdBand = GraphFactory.CreateAreaSeries(forwardPlotName, OxyColors.LightBlue, OxyColors.DodgerBlue, "X", bidirRepeatability, graphSpecs, 80);
            fwdBand.Color = OxyColor.FromAColor(40, OxyColors.LightBlue);
            fwdBand.YAxisKey = bidirRepeatability;
            return fwdBand;
        }

        /// <summary>
        /// All three panels get the same range, so values are comparable across them. Each limit is
        /// pushed outward by 10% of its own magnitude.
        /// </summary>
        private void FindMaxValueInAllThreeGraphs()
        {
            var minRigeDelta = 0.001;

            // Each limit is pushed outward by 10% of its magnitude. For example, AxisMax 5 gives a maximum
            // of 5.5, and AxisMin -2 gives a minimum of -2.2.
            GraphModel.YAxes[0].Maximum = AxisMax + .1 * Math.Abs(AxisMax);
            GraphModel.YAxes[1].Maximum = AxisMax + .1 * Math.Abs(AxisMax);
            GraphModel.YAxes[2].Maximum = AxisMax + .1 * Math.Abs(AxisMax);

            // Only the middle reversal axis is guarded: if AxisMax is 0, the maximum becomes 0.001
            // instead of 0.
            if (GraphModel.YAxes[1].Maximum == 0)
            {
                GraphModel.YAxes[1].Maximum = minRigeDelta;
            }

            GraphModel.YAxes[0].Minimum = AxisMin - .1 * Math.Abs(AxisMin);
            GraphModel.YAxes[1].Minimum = AxisMin - .1 * Math.Abs(AxisMin);
            GraphModel.YAxes[2].Minimum = AxisMin - .1 * Math.Abs(AxisMin);

            // Likewise, a minimum of 0 becomes -0.001, so an all-zero reversal panel still has a
            // non-empty range of -0.001 to 0.001.
            if (GraphModel.YAxes[1].Minimum == 0)
            {
                GraphModel.YAxes[1].Minimum = minRigeDelta * -1;
            }


        }

        private void AddAnnotations(string bidirRepeatability, string meanUnidirDeviation, string reversalAxis)
        {
            // The stored value is cast to Measurement and converted to TargetUnit, so the line
            // sits on the same X scale as the target positions.
            var zpo = (Measurement)Test.Result.TestParameters["Zero_point_offset_position"];
            var zpoPos = zpo.ToUnit(TargetUnit).Quantity;

            // Only the line in the mean panel carries the label; the other two panels get
            // unlabeled lines at the same position.
            var zpoLine = GraphFactory.GetZeroErrorLine(zpoPos, meanUnidirDeviation, ZeroLineLabel);
            GraphModel.AddAnnotation(zpoLine);

            var rZpoLine = GraphFactory.GetZeroErrorLine(zpoPos, reversalAxis);
            GraphModel.AddAnnotation(rZpoLine);

            var bwZpoLine = GraphFactory.GetZeroErrorLine(zpoPos, bidirRepeatability);
            GraphModel.AddAnnotation(bwZpoLine);
        }

        private void AddReversalStatisticsToGraphModel(LonsbroughLineSeries reversalSeries, LonsbroughLineSeries meanRevSeries)
        {
            // The reversal series is indexed by target, in the same order as the nominal targets.
            // The "as" cast gives null when the result is missing or is of another type.
            var revs = AnalysisService.Series["Reversals"];
            var meanRev = Results["MeanReversal"] as AnalysisFeature;

            double firstPosition, lastPosition, position, value;

            Measurement mmt = default(Measurement);
            // X positions come from the first run's nominal targets in TargetUnit, and Y values
            // are in ChannelUnit. Reversals needs at least NumberOfTargets entries.
            for (var i = 0; i < NumberOfTargets; i++)
            {
                mmt = Test.Result.Runs[0].NominalTargets[i];
                mmt = mmt.ToUnit(TargetUnit);
                position = mmt.Quantity;
                mmt = revs[i];
                mmt = mmt.ToUnit(ChannelUnit);
                value = mmt.Quantity;

                reversalSeries.Points.Add(new DataPoint(position, value));

                if (AxisMax <= value) AxisMax = value;
                if (AxisMin >= value) AxisMin = value;
            }

            // The first and last nominal targets set the horizontal extent of the mean line, so at
            // least one target is expected.
            mmt = Test.Result.Runs[0].NominalTargets[0];
            mmt = mmt.ToUnit(TargetUnit);
            firstPosition = mmt.Quantity;

            mmt = Test.Result.Runs[0].NominalTargets[NumberOfTargets - 1];
            mmt = mmt.ToUnit(TargetUnit);
            lastPosition = mmt.Quantity;

            // The mean reversal is a constant, drawn as a two-point flat line across the target
            // range; it is skipped when the result is absent.
            if (meanRev != null)
            {
                meanRevSeries.Points.Add(new DataPoint(firstPosition, meanRev.Value.ToUnit(ChannelUnit).Quantity));
                meanRevSeries.Points.Add(new DataPoint(lastPosition, meanRev.Value.ToUnit(ChannelUnit).Quantity));
            }

            GraphModel.AddSeries(reversalSeries);
            GraphModel.AddSeries(meanRevSeries);
        }

        /// <summary>
        /// Fills one direction's σ band and mean line from analysis series that are indexed like
        /// the nominal targets, converting each value to the channel unit.
        /// </summary>
        private void AddStatisticsToGraphModel(ApproachDirectionKind runDirection, LonsbroughAreaSeries bandSeries, LonsbroughLineSeries meanPlot)
        {
            MeasurementCollection stdDevPlusXXCol = null;
            MeasurementCollection stdDevMinusXXCol = null;
            MeasurementCollection meanDevCol = null;

            var unitOfInterest = ChannelUnit;

            var direction = Test.Result.GetRuns(runDirection);

            // The direction picks which three analysis series to read; any other direction leaves
            // the collections null.
            if (runDirection == ApproachDirectionKind.Forward)
            {
                stdDevPlusXXCol = AnalysisService.Series["Mean Plus 3StdFw"];
                stdDevMinusXXCol = AnalysisService.Series["Mean Minus 3StdFw"];
                meanDevCol = AnalysisService.Series["Fw Mean Deviations"];
            }
            else if (runDirection == ApproachDirectionKind.Reverse)
            {
                stdDevPlusXXCol = AnalysisService.Series["Mean Plus 3StdBw"];
                stdDevMinusXXCol = AnalysisService.Series["Mean Minus 3StdBw"];
                meanDevCol = AnalysisService.Series["Bw Mean Deviations"];
            }

            for (var i = 0; i < NumberOfTargets; i++)
            {
                // Target positions always come from the first run, so both directions share the
                // same X values.
                Measurement mmt = Test.Result.Runs[0].NominalTargets[i];
                mmt = mmt.ToUnit(TargetUnit);
                var targetVal = mmt.Quantity;

                mmt = meanDevCol[i];
                mmt = mmt.ToUnit(unitOfInterest);
                var meanVal = mmt.Quantity;

                mmt = stdDevPlusXXCol[i];
                mmt = mmt.ToUnit(unitOfInterest);
                var meanPlusStdDev = mmt.Quantity;

                mmt = stdDevMinusXXCol[i];
                mmt = mmt.ToUnit(unitOfInterest);
                var meanMinusStdDev = mmt.Quantity;

                // Points forms the upper edge of the area and Points2 the lower edge; the region
                // between them is filled.
                bandSeries.Points.Add(new DataPoint(targetVal, meanPlusStdDev));
                bandSeries.Points2.Add(new DataPoint(targetVal, meanMinusStdDev));
                meanPlot.Points.Add(new DataPoint(targetVal, meanVal));

                // All three values widen the shared range, so the band edges, not only the mean,
                // set the axis limits.
                FindMinAndMax(meanVal, meanPlusStdDev, meanMinusStdDev);
            }

            GraphModel.AddSeries(bandSeries);
            GraphModel.AddSeries(meanPlot);

        }

        /// <summary>
        /// Each value can raise AxisMax or lower AxisMin. For example, mean 2, upper 5 and lower -1
        /// from start values of 0 leave AxisMax at 5 and AxisMin at -1.
        /// </summary>
        private void FindMinAndMax(double meanVal, double meanPlusStdDev, double meanMinusStdDev)
        {
            if (AxisMax <= meanVal) AxisMax = meanVal;
            if (AxisMin >= meanVal) AxisMin = meanVal;
            if (AxisMax <= meanPlusStdDev) AxisMax = meanPlusStdDev;
            if (AxisMin >= meanPlusStdDev) AxisMin = meanPlusStdDev;
            if (AxisMax <= meanMinusStdDev) AxisMax = meanMinusStdDev;
            if (AxisMin >= meanMinusStdDev) AxisMin = meanMinusStdDev;
        }

        #endregion Private Members
    }
}
