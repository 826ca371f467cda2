/*
 * Adds an uncertainty note to the ISO 230-2 plot view model. The note follows
 * UncertaintyChangedEvent messages that carry the model's id, goes into the print model through
 * ModifyPrintModel, and has its title re-read when settings change. Instances come only from the
 * two factories, which choose the plain or the triplet layout through the flag passed to the base
 * Initialize.
 */
using System;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels
{
    public class PlotViewModel : Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.PlotViewModel, ISupportUncertainty
    {
        private string m_uncertaintyComment;

        /// <summary>
        /// Protected, so callers must go through CreateDefault or CreateWithTripletPlot, which run
        /// Initialize. The base constructor receives eventAggregator before it is checked for null,
        /// and both subscriptions made here are active from construction on.
        /// </summary>
        protected PlotViewModel(ITestDocument test, 
                                string channelName, 
                                Infrastructure.Services.IAnalysisService isoPlot, 
                                IEventAggregator eventAggregator, 
                                string id,
                                IStringService stringService)
            : base(test, channelName, isoPlot, eventAggregator, stringService)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            this.Id = id;
            eventAggregator.GetEvent<UncertaintyChangedEvent>().Subscribe(OnUncertaintyChangedEvent);
            eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
        }

        public string Id { get; private set; }

        /// <summary>
        /// Raises PropertyChanged only when the text changes; AnalysisModule relies on this to stop
        /// republishing an unchanged note.
        /// </summary>
        public string UncertaintyComment
        {
            get { return m_uncertaintyComment; }
            set
            {
                if (m_uncertaintyComment != value)
                {
                    m_uncertaintyComment = value;
                    OnPropertyChanged(() => UncertaintyComment);
                }
            }
        }

        /// <summary>
        /// Read from the settings culture on each get, so OnSettingsChanged only has to raise
        /// PropertyChanged for bindings to fetch the new text.
        /// </summary>
        public string UncertaintyTitle
        {
            get
            { return StringService.GetSettingsCultureString("LblUncertaintyNotes");
            }
        }

        /// <summary>
        /// Builds a model with Initialize(false). If initialising throws, the model is disposed and
        /// the exception rethrown, so a half-built model never reaches the caller.
        /// </summary>
        public static PlotViewModel CreateDefault(ITestDocument test,
                                                  string channelName,
                                                  IAnalysisService isoPlot,
                                                  IEventAggregator eventAggregator,
                                                  string id,
                                                  IStringService stringService)
        {
            var result = new PlotViewModel(test, channelName, isoPlot, eventAggregator, id, stringService);
            try
            {
                result.Initialize(false);
                return result;
            }
            catch (Exception)
            {
                if (result != null)
                {
                    result.Dispose(true);
                }
                throw;
            }
        }

        /// <summary>
        /// Same as CreateDefault but with Initialize(true), the layout Analyse shows for
        /// bidirectional tests.
        /// </summary>
        public static PlotViewModel CreateWithTripletPlot(ITestDocument test,
                                                          string channelName,
                                                          IAnalysisService isoPlot,
                                                          IEventAggregator eventAggregator,
                                                          string id,
                                                          IStringService stringService)
        {
            var result = new PlotViewModel(test, channelName, isoPlot, eventAggregator, id, stringService);
            try
            {
                result.Initialize(true);
                return result;
            }
            catch (Exception)
            {
                if (result != null)
                {
                    result.Dispose(true);
                }
                throw;
            }
        }


        /// <summary>
        /// Copies the current note into the print model; a null print model throws.
        /// </summary>
        protected override void ModifyPrintModel(IsoBasePrintModel printModel)
        {
            if (printModel != null)
            {
                printModel.UncertaintyNotes = this.UncertaintyComment;
            }
            else
            {
                throw new ArgumentNullException("printModel");
            }
        }

        private void OnSettingsChanged(Infrastructure.Library.Events.SettingsModelPayload obj)
        {
            this.OnPropertyChanged(() => UncertaintyTitle);
        }

        /// <summary>
        /// Takes the note only from events carrying this model's id. Because the setter ignores an
        /// equal value, an event that repeats the current note raises nothing.
        /// </summary>
        private void OnUncertaintyChangedEvent(UncertaintyChangedEventArguments evt)
        {
            if (evt.Id == this.Id)
            {
                this.UncertaintyComment = evt.Uncertainty;
            }
        }
    }
}
