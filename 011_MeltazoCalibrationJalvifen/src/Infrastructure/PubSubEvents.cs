/*
 * Declares the Prism PubSubEvent types that loosely coupled parts of the application exchange
 * through the event aggregator, plus the payload classes some of them carry. Each event class is
 * empty; its type is the key passed to IEventAggregator.GetEvent, and its generic argument fixes
 * the payload type that subscribers receive. Most events carry EventArgs and act as bare
 * notifications; a few carry a string, an IUnitService or one of the argument classes declared
 * here.
 */
using System;
using MongoDB.Bson.Serialization.Attributes;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary> This file contains all PubSub Events emitted within Jalvifen</summary>

    public class LocaleUnitChangedEvent : PubSubEvent<IUnitService>
    { }

    public class LoadTestMethodsRequestedEvent : PubSubEvent<EventArgs>
    { }

    public class TestStartedEvent : PubSubEvent<EventArgs>
    { }

    public class TestEndedEvent : PubSubEvent<EventArgs>
    { }

    public class DeviceChangedEvent : PubSubEvent<EventArgs>
    { }

    public class TargetResolutionChangedEvent : PubSubEvent<EventArgs>
    { }

    public class AxisUnderTestChangedEvent : PubSubEvent<string>
    { }

    public class UpdateChannelsEvent : PubSubEvent<string>
    { }

    public class ChannelChangedEvent : PubSubEvent<ChannelChangedEventArgs>
    { }

    public class ThemeChangedEvent : PubSubEvent<EventArgs>
    { }

    public class UpdateMachineDwellEvent : PubSubEvent<EventArgs>
    { }
    
    /// <summary>
    /// Payload of TestMethodChangedEvent; the test method is set only in the constructor.
    /// </summary>
    public class TestMethodChangedEventArgs : EventArgs
    {
        public TestMethod TestMethod { get; private set; }

        public TestMethodChangedEventArgs(TestMethod testMethod)
        {
            TestMethod = testMethod;
        }
    }

    /// <summary>
    /// Payload of ChannelChangedEvent, pairing a channel name with its unit; both are set only in
    /// the constructor.
    /// </summary>
    public class ChannelChangedEventArgs : EventArgs
    {
        public string Name { get; private set; }
        public IUnit Unit { get; private set; }

        public ChannelChangedEventArgs(string channelName, IUnit unit)
        {
            Name = channelName;
            Unit = unit;
        }
    }

    /// <summary>
    /// Carries a compensation type name as a string, set once at construction.
    /// </summary>
    public class CompensationUpdatedEventArgs : EventArgs
    {
        public string CompensationType { get; private set; }

        public CompensationUpdatedEventArgs(string compensationType)
        {
            CompensationType = compensationType;
        }
    }

    public class TargetSequenceGeneratedEvent : PubSubEvent<EventArgs>
    { }

    public class TestMethodChangedEvent : PubSubEvent<TestMethodChangedEventArgs>
    { }

    public class RegionNavigationRequestedEvent : PubSubEvent<EventArgs>
    { }

    public class ShowTestInfoEvent : PubSubEvent<EventArgs>
    { }

    public class ColumnsChangedEvent : PubSubEvent<EventArgs>
    { }

    public class CalibrationNotificationChangedEvent : PubSubEvent<EventArgs> 
    { }

    public class ErrorNamingConventionChangedEvent : PubSubEvent<EventArgs>
    { }

    public class AngularOpticalFactorChangedEvent : PubSubEvent<EventArgs>
    { }

    public class SkipXM60SignDetectionStep : PubSubEvent<EventArgs>
    { }

    public class FlipXM60SignDetectionStep : PubSubEvent<EventArgs>
    { }

    public class AlignmentViewClosedEvent : PubSubEvent<EventArgs>
    { }
}
