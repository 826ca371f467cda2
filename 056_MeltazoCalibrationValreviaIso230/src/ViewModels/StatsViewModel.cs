/*
 * Adds to the ISO 230-2 statistics model the same uncertainty note that PlotViewModel adds to the
 * plot model. The note follows UncertaintyChangedEvent messages with a matching id, goes into
 * printed tables, and has its title refreshed when settings change.
 */
using System;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels
{
    public class StatsViewModel : Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.StatisticsModel, ISupportUncertainty
    {
        private string m_uncertaintyComment;

        /// <summary>
        /// Public, and unlike PlotViewModel it is used straight after construction with no
        /// Initialize call. The base constructor receives eventAggregator before it is checked for
        /// null.
        /// </summary>
        public StatsViewModel(ITestDocument test, 
                              string channel, 
                              Infrastructure.Services.IAnalysisService analysis, 
                              IEventAggregator eventAggregator, 
                              string id,
                              IStringService stringService)
            : base(test, channel, analysis, eventAggregator, stringService)
        {
            if (eventAggregator == null)
            {
                throw new ArgumentNullException("eventAggregator");
            }

            this.Id = id;
            eventAggregator.GetEvent<UncertaintyChangedEvent>().Subscribe(OnUncertaintyChangedEvent);
            eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
        }

        public string Id { get; private set; }

        /// <summary>
        /// Setting an equal value raises nothing, which ends the republish cycle in AnalysisModule.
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

        public string UncertaintyTitle
        {
            get
            {
                return StringService.GetSettingsCultureString("LblUncertaintyNotes");
            }
        }

        /// <summary>
        /// Puts the note into the printed table; a null print model throws.
        /// </summary>
        protected override void ModifyPrintModel(IsoBasePrintModel printModel)
        {
            if (printModel == null)
            {
                throw new ArgumentNullException("printModel");
            }
            printModel.UncertaintyNotes = this.UncertaintyComment;

        }

        private void OnSettingsChanged(Infrastructure.Library.Events.SettingsModelPayload obj)
        {
            this.OnPropertyChanged(() => UncertaintyTitle);
        }

        /// <summary>
        /// For example, an event with id "iso" and text "2 µm" sets the note on a model made with
        /// id "iso" and leaves models with other ids unchanged.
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
