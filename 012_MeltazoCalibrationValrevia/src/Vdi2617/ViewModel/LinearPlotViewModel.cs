using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Vdi3341.ViewModel;

namespace Meltazo.Calibration.Valrevia.Vdi2617.ViewModel
{
    /// <summary>
    /// Graph drawing and event handling come from GraphicalViewModel in the Vdi3341 namespace; this
    /// class only adds the header, title and rank that IViewModel asks for.
    /// </summary>
    public class LinearPlotViewModel : GraphicalViewModel, IViewModel
    {
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="LinearPlotViewModel" /> class.
        /// </summary>
        /// <param name="test">The VDI test.</param>
        /// <param name="channelName">Name of the calibration.</param>
        /// <param name="vdiPlot">the vdi analysis service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="stringService">The <see cref="IStringService"/> object used to load strings.</param>
        public LinearPlotViewModel(ITestDocument test, string channelName, IAnalysisService vdiPlot, IEventAggregator eventAggregator, IStringService stringService)
        : base(test, channelName, vdiPlot, eventAggregator, stringService)
        {
            // The string service is kept here as well as passed to the base class, because the
            // properties below read it directly.
            m_stringService = stringService;
        }

        /// <summary>
        /// Gets the name of the data column header.
        /// </summary>
        /// <value>The name of the data column header.</value>
        public string DataColumnHeaderName
        {
            get
            {
                // The column header comes from the settings culture, while the view title below
                // uses GetString, so the two can appear in different languages.
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        /// Gets the name of the view.
        /// </summary>
        /// <value>The name of the view.</value>
        public string ViewName 
        {
            get
            {
                return m_stringService.GetString("GraphPlotTitle"); 
            }
        }

        /// <summary>
        /// Gets the view rank. 0 is the most important, higher number is lower importance
        /// </summary>
        public int ViewRank 
        {
            get 
            {
                // Rank 2 makes this view third in importance, after the views ranked 0 and 1.
                return 2;
            }
        }
    }
}
