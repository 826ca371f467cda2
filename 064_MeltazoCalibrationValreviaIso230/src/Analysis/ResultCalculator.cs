#region

using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part6.Analysis
{
    /// <summary>
    ///     Calculates maximum parameters of all analysis.
    /// </summary>
    public class ResultCalculator
    {
        /// <summary>
        /// The caller's list is kept as given, not copied, so later changes to it show up in the
        /// next ComputeMaxResults call.
        /// </summary>
        private readonly List<DiagonalTestInfo> m_diagonalTests;
        private readonly IStringService m_stringService;
        private List<AnalysisService> m_analysisServices;
        private AnalysisFeature m_maxReversal;
        private AnalysisFeature m_maxStandardDeviation;

        /// <summary>
        ///     Initializes a new instance of the <see cref="ResultCalculator" /> class.
        /// </summary>
        /// <param name="diagonalTests"> The diagonal tests. </param>
        /// <param name="stringService"> The string service. </param>
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public ResultCalculator(List<DiagonalTestInfo> diagonalTests, IStringService stringService)
        {
            // Null means no diagonal has been compared yet. CalculateMaximumError uses this to
            // take the first result as the starting maximum.
            m_maxReversal = null;
            m_maxStandardDeviation = null;
            m_diagonalTests = diagonalTests;
            m_stringService = stringService;
        }

        /// <summary>
        ///     Gets the Maximum Standard Deviation..
        /// </summary>
        /// <value> The maximum standard deviation. </value>
        public AnalysisFeature MaxStandardDeviation
        {
            get { return m_maxStandardDeviation; }
        }

        /// <summary>
        ///     Gets the maximum reversal.
        /// </summary>
        /// <value> The maximum reversal. </value>
        public AnalysisFeature MaxReversal
        {
            get { return m_maxReversal; }
        }

        /// <summary>
        ///     Gets the analyser services.
        /// </summary>
        /// <value> The analyser services. </value>
        public List<AnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        /// <summary>
        ///     Computes the  max results.
        /// </summary>
        public void ComputeMaxResults()
        {
            // A fresh list on each call, so AnalysisServices only holds the services from the
            // latest run.
            m_analysisServices = new List<AnalysisService>();
            m_maxReversal = null;
            m_maxStandardDeviation = null;

            foreach (var diagonalTestInfo in m_diagonalTests)
            {
                var iso10360Test = diagonalTestInfo.DiagonalTest;
                var analysisService = new AnalysisService(m_stringService);
                analysisService.DiagonalName = diagonalTestInfo.DiagonalName;
                // The "as" cast gives null if the test is not an AnalysisTestDocument, and that
                // null is passed straight to Analyse.
                var analyser = iso10360Test as AnalysisTestDocument;

                // Only the first channel is analysed
                var globalHeader = iso10360Test.TestDoc.Channels.Keys.First();

                // First() throws if the test has no channels, so every diagonal needs at least one
                // channel.
                analysisService.Analyse(analyser, globalHeader);
                m_analysisServices.Add(analysisService);
            }

            // Runs only after every diagonal has been analysed, because it reads the results of
            // all services.
            CalculateMaximumError();
        }

        private void CalculateMaximumError()
        {
            // compute the maximun error of the diagonal tests  in each analysis
            foreach (var analyt in m_analysisServices)
            {
                // The indexer throws if a result lacks the "SysDevE" or "LblReversal" key. The
                // "as" cast gives null if the entry is not an AnalysisFeature.
                AnalysisFeature standardDeviation = (analyt.AnalysisResult.Results["SysDevE"] as AnalysisFeature);
                AnalysisFeature reversalValue = (analyt.AnalysisResult.Results["LblReversal"] as AnalysisFeature);

                // With no diagonals the loop never runs, so both maxima stay null.
                if (m_maxStandardDeviation == null)
                {
                    m_maxStandardDeviation = standardDeviation;
                }
                else if (m_maxStandardDeviation.Value.Quantity < standardDeviation.Value.Quantity)
                {
                    m_maxStandardDeviation = standardDeviation;
                }

                // The reversal is tracked on its own, so the maximum reversal can come from a
                // different diagonal than the maximum deviation.
                if (m_maxReversal == null)
                {
                    m_maxReversal = reversalValue;
                }
                else if (m_maxReversal.Value.Quantity < reversalValue.Value.Quantity)
                {
                    m_maxReversal = reversalValue;
                }
            }
        }
    }
}
