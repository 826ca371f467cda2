/*
 * Prism event that carries an uncertainty note together with the id of the view models meant to
 * take it.
 */
using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels
{
    public class UncertaintyChangedEvent : PubSubEvent<UncertaintyChangedEventArguments>
    {
    }

    public class UncertaintyChangedEventArguments
    {
        public UncertaintyChangedEventArguments(string id, string uncertainty)
        {
            this.Id = id;
            this.Uncertainty = uncertainty;
        }

        /// <summary>
        /// Compared with each receiver's own Id; AnalysisModule always uses "iso".
        /// </summary>
        public string Id
        {
            get;
            set;
        }

        public string Uncertainty
        {
            get;
            set;
        }
    }
}
