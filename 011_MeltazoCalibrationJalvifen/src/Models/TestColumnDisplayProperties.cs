/*
 * Exposes the visibility of each open-test column as a bool bound directly to Settings.Default,
 * with no copy kept in the object. Each setter writes its setting, raises PropertyChanged for
 * binding, then publishes a ColumnsChangedEvent through the Prism event aggregator so other
 * components can react to the new column set. ColumnsDisplayed combines most of the flags into one
 * check. Nothing in this class calls Settings.Default.Save.
 */
using System;
using System.ComponentModel;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TestColumnDisplayProperties : INotifyPropertyChanged
    {
        /// <summary>
        /// Required by every setter; the constructor rejects a null aggregator through Guard.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// Holds no column state itself, since all values come from Settings.Default, so several
        /// instances always report the same flags.
        /// </summary>
        public TestColumnDisplayProperties(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_eventAggregator = eventAggregator;
        }
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copies the delegate to a local first, so a handler removed on another thread between the
        /// null check and the call cannot cause a NullReferenceException.
        /// </summary>
        private void OnPropertyChanged(string name)
        {
            var handler = PropertyChanged;

            if (handler != null)
            {
                handler.Invoke(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Every flag setter has this shape and does not compare against the old value, so
        /// assigning the current value still raises PropertyChanged and publishes
        /// ColumnsChangedEvent.
        /// </summary>
        public bool FirstTargetVisible
        {
            get { return Settings.Default.OpenTest_FirstTargetVisible; }
            set 
            { 
                // The setting is written first, so listeners notified on the next two lines read
                // the new value through the getter.
                Settings.Default.OpenTest_FirstTargetVisible = value;
                OnPropertyChanged("FirstTargetVisible");
                // The event carries only EventArgs.Empty, so subscribers must read the flags
                // themselves to learn what changed.
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool LastTargetVisible
        {
            get { return Settings.Default.OpenTest_LastTargetVisible; }
            set 
            { 
                Settings.Default.OpenTest_LastTargetVisible = value;
                OnPropertyChanged("LastTargetVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool IntervalVisible
        {
            get { return Settings.Default.OpenTest_IntervalVisible; }
            set 
            { 
                Settings.Default.OpenTest_IntervalVisible = value;
                OnPropertyChanged("IntervalVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool SequenceVisible
        {
            get { return Settings.Default.OpenTest_SequenceVisible; }
            set 
            { 
                Settings.Default.OpenTest_SequenceVisible = value;
                OnPropertyChanged("SequenceVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool NumberOfRunsVisible
        {
            get { return Settings.Default.OpenTest_NumberOfRunsVisible; }
            set 
            { 
                Settings.Default.OpenTest_NumberOfRunsVisible = value;
                OnPropertyChanged("NumberOfRunsVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool IsBidirectionalVisible
        {
            get { return Settings.Default.OpenTest_IsBidirectionalVisible; }
            set 
            { 
                Settings.Default.OpenTest_IsBidirectionalVisible = value;
                OnPropertyChanged("IsBidirectionalVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool FixedMaterialTemperatureVisible
        {
            get { return Settings.Default.OpenTest_FixedMaterialTemperatureVisible; }
            set 
            { 
                Settings.Default.OpenTest_FixedMaterialTemperatureVisible = value;
                OnPropertyChanged("FixedMaterialTemperatureVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool RandomTargetsVisible
        {
            get { return Settings.Default.OpenTest_RandomTargetsVisible; }
            set 
            { 
                Settings.Default.OpenTest_RandomTargetsVisible = value;
                OnPropertyChanged("RandomTargetsVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Backed by the setting OpenTest_TriggerVisible; the property and setting names differ.
        /// </summary>
        public bool TriggerModeVisible
        {
            get { return Settings.Default.OpenTest_TriggerVisible; }
            set 
            { 
                Settings.Default.OpenTest_TriggerVisible = value;
                OnPropertyChanged("TriggerModeVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool MachineNameVisible
        {
            get { return Settings.Default.OpenTest_MachineNameVisible; }
            set 
            { 
                Settings.Default.OpenTest_MachineNameVisible = value;
                OnPropertyChanged("MachineNameVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool SerialNumberVisible
        {
            get { return Settings.Default.OpenTest_SerialNumberVisible; }
            set
            {
                Settings.Default.OpenTest_SerialNumberVisible = value;
                OnPropertyChanged("SerialNumberVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public bool AxisNameVisible
        {
            get { return Settings.Default.OpenTest_AxisNameVisible; }
            set 
            { 
                Settings.Default.OpenTest_AxisNameVisible = value;
                OnPropertyChanged("AxisNameVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Backed by the setting OpenTest_MeasurementMode; the property and setting names differ.
        /// </summary>
        public bool MeasurementModeVisible
        {
            get { return Settings.Default.OpenTest_MeasurementMode; }
            set 
            { 
                Settings.Default.OpenTest_MeasurementMode= value;
                OnPropertyChanged("MeasurementModeVisible");
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Returns true only when all thirteen flags it checks are false, that is, when none of
        /// those columns is visible. SerialNumberVisible and RandomTargetsVisible are not checked,
        /// so their state does not affect the result.
        /// </summary>
        public bool ColumnsDisplayed()
        {
            return !AxisNameVisible
                && !FirstTargetVisible
                && !IntervalVisible
                && !NumberOfRunsVisible
                && !IsBidirectionalVisible
                && !FixedMaterialTemperatureVisible
                && !LastTargetVisible
                && !MachineNameVisible
                && !MeasurementModeVisible
                && !SequenceVisible
                && !TriggerModeVisible 
                && !ChannelNameVisible
                && !StartDateVisible;
        }

        /// <summary>
        /// Uses nameof, so renaming the property keeps the notification name in step; the
        /// properties above pass string literals that must be edited by hand.
        /// </summary>
        public bool ChannelNameVisible
        {
            get { return Settings.Default.OpenTest_ChannelNameVisible; }
            set
            {
                Settings.Default.OpenTest_ChannelNameVisible = value;
                OnPropertyChanged(nameof(ChannelNameVisible));
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Same pattern as ChannelNameVisible, backed by OpenTest_StartDateVisible.
        /// </summary>
        public bool StartDateVisible
        {
            get { return Settings.Default.OpenTest_StartDateVisible; }
            set
            {
                Settings.Default.OpenTest_StartDateVisible = value;
                OnPropertyChanged(nameof(StartDateVisible));
                m_eventAggregator.GetEvent<ColumnsChangedEvent>().Publish(EventArgs.Empty);
            }
        }
    }
}
