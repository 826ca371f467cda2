using System;

using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;

using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
	/// <summary>
	/// Hosts the full measurement view for one channel as a tab and rebuilds it whenever settings
	/// change.
	/// </summary>
	public class MeasurementViewModel : BindableBase, IViewModel
	{
		/// <summary>
		/// Name of channel being analysed
		/// </summary>
		private readonly string m_channelName;

		/// <summary>
		/// UI Strings
		/// </summary>
		private readonly IStringService m_stringService;

		/// <summary>
		/// Test document being analysed
		/// </summary>
		private readonly AnalysisTestDocument m_test;

		/// <summary>
		/// Prism Event Aggregator
		/// </summary>
		private readonly IEventAggregator m_eventAggregator;

		/// <summary>
		/// Backing field for measurement summary view model.
		/// </summary>
		private RawMeasurementViewModel m_measurementViewModel;

		/// <summary>
		/// Constructor for new instances of the MeasurementViewModel class.
		/// </summary>
		/// <param name="test">Test</param>
		/// <param name="channelName">Channel name</param>
		/// <param name="eventAggregator">Prism event handler</param>
		/// <param name="stringService">UI Strings</param>
		public MeasurementViewModel(AnalysisTestDocument test, string channelName, IEventAggregator eventAggregator, IStringService stringService)
		{
			Guard.ArgumentNotNull(test, nameof(test));

			Guard.ArgumentNotNullOrEmpty(channelName, nameof(channelName));

			Guard.ArgumentNotNull(eventAggregator, nameof(eventAggregator));

			Guard.ArgumentNotNull(stringService, nameof(stringService));

			this.m_stringService = stringService;

			if (!test.TestDoc.Channels.ContainsKey(channelName))
			{
				throw new ArgumentException(stringService.GetString("ChanneldoesntExistMessage"));
			}
			this.m_eventAggregator = eventAggregator;
			// The event aggregator was already checked for null above, so this test always passes;
			// the subscription is made once per instance.
			if (this.m_eventAggregator != null)
			{
				SettingsChangedEvent settingsChangedEvent = this.m_eventAggregator.GetEvent<SettingsChangedEvent>();
				if (settingsChangedEvent != null)
				{
					// Prism subscriptions hold a weak reference by default, so this does not keep
					// the view model alive after its tab closes.
					settingsChangedEvent.Subscribe(OnSettingsChanged);
				}
			}
			this.m_test = test;
			this.m_channelName = channelName;
			this.m_measurementViewModel = new RawMeasurementViewModel(test, channelName, this.m_eventAggregator, stringService);
		}

		public RawMeasurementViewModel DetailedMeasurementViewModel
		{
			get
			{
				return this.m_measurementViewModel;
			}
		}

		/// <summary>
		/// Gets the name of this view as it is to appear in tabbed display.
		/// </summary>
		public string ViewName
		{
			get
			{
				// The tab name comes from the current detailed view model, so it follows any
				// rebuild made after a settings change.
				return "Measurement" + ":  " + this.DetailedMeasurementViewModel.MeasurementName;
			}
		}

		/// <summary>
		/// Gets a numbers which defines the order in which views are to appear on tabs.
		/// Views may share a rank.
		/// </summary>
		public int ViewRank
		{
			get
			{
				// Views with a lower or equal rank may appear beside this one; rank 4 is shared by
				// any view returning the same number.
				return 4;
			}
		}

		private void OnSettingsChanged(SettingsModelPayload model)
		{
			// A new detailed view model is built from the stored test and channel rather than
			// updating the old one, so every setting is reapplied from scratch.
			this.m_measurementViewModel = new RawMeasurementViewModel(m_test, m_channelName, m_eventAggregator, m_stringService);
			// Raising the change lets the bound view swap to the rebuilt view model.
			this.OnPropertyChanged("DetailedMeasurementViewModel");
		}
	}
}
