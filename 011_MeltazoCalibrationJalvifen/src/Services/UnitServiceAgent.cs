/*
 * Forwards the unit service's LocaleUnitChanged event onto the Prism event aggregator. The
 * constructor resolves the IUnitService, subscribes to it and registers that same instance in the
 * container. Each locale-unit change is then republished as a LocaleUnitChangedEvent.
 */
using System;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class UnitServiceAgent
    {
        private IEventAggregator m_eventAggregator;

        public UnitServiceAgent(IUnityContainer container)
        {
            if (container == null)
            {
                throw new ArgumentNullException(nameof(container));
            }

            var unitService = container.Resolve<IUnitService>();
            unitService.LocaleUnitChanged += LocaleUnitChanged;
            // Registering the resolved object makes later IUnitService resolutions from this
            // container return the instance this agent listens to.
            container.RegisterInstance(unitService);

            m_eventAggregator = container.Resolve<IEventAggregator>();
        }

        private void LocaleUnitChanged(object sender, EventArgs e)
        {
            // The payload is the sender cast to IUnitService, which is null when the sender is of
            // another type.
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Publish((sender as IUnitService));
        }
    }
}
