using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using System.Windows.Data;
using System.ComponentModel;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// The ViewModel for the TestViewModel, referenced in the View class <see cref="SixDoFTestView"/>. This
    /// ViewModel is of a generic measurement and is populated using the <see cref="MeasurementPreviewViewModel"/>
    /// class of ViewModels.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class SixDoFTestViewModel : BindableBase, IViewModel
    {
        #region members

        private readonly IStringService m_stringService;
        private IEventAggregator m_eventAggregator;

        private IMachineInfo m_machine;
        private ListCollectionView m_measurements;
        
        private AnalysisTestDocument m_test;
        #endregion

        /// <summary>
        /// Creates a new instance of the <see cref="SixDoFTestViewModel"/> class.
        /// </summary>
        /// <param name="test">The analysis test document for which to display measurements</param>
        /// <param name="machine">The laser xm machine</param>
        /// <param name="eventAggregator">The global event aggregator</param>
        /// <param name="stringService">The service allowing one to look up from a list of text</param>
        public SixDoFTestViewModel(AnalysisTestDocument test, IMachineInfo machine, IEventAggregator eventAggregator, IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(stringService, "stringService");
            Guard.ArgumentNotNull( eventAggregator, "m_eventAggregator");

            //---- Guard against a test document not having axes defined
            Guard.ArgumentNotNull(test.TestDoc, "test.TestDoc");
            Guard.ArgumentNotNull(test.TestDoc.AxesUnderTest.Machine, "test.TestDoc.AxesUnderTest.Machine");

            // Channel keys are listed only for the count check below.
            var channels = test.TestDoc.Channels.Keys.ToList();

            m_stringService = stringService;

            if (channels.Count == 6 && channels.Count == 1)
                throw new InvalidOperationException(m_stringService.GetString("SixDofRequirementMessage"));

            // Subscribe to event to notify when the settings are saved
            var settingsChangedEvent = eventAggregator.GetEvent<SettingsChangedEvent>();

            // A missing event skips the subscription, and settings changes then never rebuild the
            // previews.
            if(settingsChangedEvent != null)
                settingsChangedEvent.Subscribe(OnSettingsChanged);

            var items = new List<MeasurementPreviewViewModel>();

            // One preview is made per non-environmental channel, in dictionary enumeration order.
            // A test with only environmental channels gets an empty Measurements list.
            foreach (var ch in test.TestDoc.Channels)
            {
                //don't show environmental measurements on the graph
                if (!ChannelLibrary.IsEnvironmentalChannel(ch.Value))
                {
                    var item = new MeasurementPreviewViewModel(test, machine, ch.Key, eventAggregator, m_stringService);
                    item.FireAnalysisEvent += MeasurementView_FireAnalysisEvent;
                    items.Add( item );
                }
            }

            // Any property change on the test, whatever its name, redraws every preview.
            test.PropertyChanged += Test_PropertyChanged;
            
            m_measurements = new ListCollectionView(items);
            m_test = test;
            m_machine = machine;
            m_eventAggregator = eventAggregator;
        }

        /// <summary>
        /// Event that is fired to notify that a different analysis type should be displayed in relation to the current
        /// graphs displayed in the SixDofTestView. This can be anything from Noise, Specification, Single Line Fit etc.
        /// </summary>
        public event EventHandler<UniqueItemSelectedEventArgs> FireAggregateAnalysisEvent;

        /// <summary>
        /// A list of <see cref="MeasurementPreviewViewModel"/> which is used to drive the child ViewModels storyboards
        /// which feet into the visual hierarchy of radiobuttons, images and such.
        /// </summary>
        public ICollectionView Measurements
        {
            get { return m_measurements; }
        }


        /// <summary>
        /// Calculates the number of columns to display in the Test view.
        /// </summary>
        public int NumberOfColumns
        {
            get
            {
                // Only exactly one preview gives a single column; zero or two or more give two.
                // For example, three previews lay out as two columns over two rows.
                if (m_measurements.Count == 1)
                    return 1;
                else
                    return 2;
            }
        }

       

        /// <summary>
        /// Hierarchical name of the view (will be used within the treeview)
        /// </summary>
        public string ViewName
        {
            get { return "Test: " + m_test.TestDoc.Name; }
        }

        /// <summary>
        /// Hierarchical rank of the View (will be used within the treeview)
        /// </summary>
        public int ViewRank
        {
            // The fixed rank places every test view at the same level of the tree.
            get { return 3; }
        }

        /// <summary>
        /// Event firing delegate that will notify of analysis previews
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="selectedTest"></param>
        private void MeasurementView_FireAnalysisEvent(object sender, UniqueItemSelectedEventArgs selectedTest)
        {
            FireAggregateAnalysisEvent(null, selectedTest);
        }

        private void Test_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            foreach (var item in m_measurements)
            {
                var measurement = (item as MeasurementPreviewViewModel);
                if (measurement != null)
                    measurement.UpdateGraphPlot(m_test);
            }

            OnPropertyChanged("Measurements");
            // The refresh comes after the plots are updated so the view re-reads items that now
            // hold the new graphs.
            Measurements.Refresh();
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // If settings is updated update forward
            if (obj != null)
            {
                // The payload's count is shared across all subscribers. Only the handler that sees
                // it at 0 rebuilds previews from the current channels; later handlers only
                // refresh.
                if (obj.count == 0)
                {
                    var items = new List<MeasurementPreviewViewModel>();

                    foreach (var ch in m_test.TestDoc.Channels)
                    {
                        //don't show environmental measurements on the graph
                        if (!ChannelLibrary.IsEnvironmentalChannel(ch.Value))
                        {
                            // The rebuilt previews get fresh FireAnalysisEvent subscriptions; the
                            // replaced previews are not unsubscribed here.
                            var item = new MeasurementPreviewViewModel(m_test, m_machine, ch.Key, m_eventAggregator, m_stringService);
                            item.FireAnalysisEvent += MeasurementView_FireAnalysisEvent;
                            items.Add(item);
                        }
                    }

                    // Replacing the field makes NumberOfColumns follow the new preview count. The
                    // Measurements notification below tells the bindings to pick up the new view.
                    m_measurements = new ListCollectionView(items);
                }
                // The count is incremented whether or not a rebuild happened, so each call moves
                // it on by one.
                obj.count++;
                m_measurements.Refresh();
                OnPropertyChanged("Measurements");
            }
        }
    }
}
