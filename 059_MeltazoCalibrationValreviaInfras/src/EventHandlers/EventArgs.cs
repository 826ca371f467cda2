// Event argument classes that the analysis program and its modules pass between views; written
// from their callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers
{
    /// <summary>
    /// Status of a long running operation, shown by the busy/progress windows.
    /// </summary>
    public class ProgressViewModel : INotifyPropertyChanged
    {
        private bool m_requestViewClose;
        private string m_status;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Gets or sets a value indicating whether the progress view should close.</summary>
        public bool RequestViewClose
        {
            get { return m_requestViewClose; }
            set { m_requestViewClose = value; OnPropertyChanged("RequestViewClose"); }
        }

        /// <summary>Gets or sets the status text.</summary>
        public string Status
        {
            get { return m_status; }
            set { m_status = value; OnPropertyChanged("Status"); }
        }

        private void OnPropertyChanged(string name)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(name));
        }
    }

    /// <summary>Carries a progress change.</summary>
    public class ProgressChangedEventArgs : EventArgs
    {
        public ProgressChangedEventArgs(ProgressViewModel progress)
        {
            Progress = progress;
        }

        public ProgressViewModel Progress { get; private set; }
    }

    /// <summary>A request to load a test, optionally for one channel.</summary>
    public class LoadTestEventArgs : EventArgs
    {
        public LoadTestEventArgs(ITest test) : this(test, null)
        {
        }

        public LoadTestEventArgs(ITest test, string channelName)
        {
            Test = test;
            ChannelName = channelName;
        }

        public LoadTestEventArgs(ITest test, string channelName, AnalysisTestDocument cloneTestDocument, bool isTestOffset)
            : this(test, channelName)
        {
            CloneTestDocument = cloneTestDocument;
            IsTestOffset = isTestOffset;
        }

        public ITest Test { get; private set; }

        public string ChannelName { get; private set; }

        public AnalysisTestDocument CloneTestDocument { get; private set; }

        public bool IsTestOffset { get; private set; }

        /// <summary>Gets or sets the name of the view that asked for the load.</summary>
        public string Source { get; set; }
    }

    /// <summary>A request to show test channels in the compare view.</summary>
    public class LoadInCompareViewEventArgs : EventArgs
    {
        public LoadInCompareViewEventArgs(IList<LoadTestEventArgs> channels)
        {
            Channels = channels;
        }

        public IList<LoadTestEventArgs> Channels { get; private set; }
    }

    /// <summary>Names one selected item, by id or by name.</summary>
    public class UniqueItemSelectedEventArgs : EventArgs
    {
        public UniqueItemSelectedEventArgs(Guid id)
        {
            Id = id;
            StrId = id.ToString();
        }

        public UniqueItemSelectedEventArgs(string strId)
        {
            StrId = strId;
        }

        public Guid Id { get; private set; }

        public string StrId { get; private set; }
    }

    /// <summary>Tells whether the closing view needs its parent refreshed.</summary>
    public class RequireRefreshEventArgs : EventArgs
    {
        public RequireRefreshEventArgs(bool requireRefresh)
        {
            RequireRefresh = requireRefresh;
        }

        public bool RequireRefresh { get; private set; }
    }

    /// <summary>How the on-demand test browser is to be opened.</summary>
    public class TestBrowserConfigurationEventArgs : EventArgs
    {
        public TestBrowserConfigurationEventArgs(string measurementKind, string equipmentKind, bool closeOnLoad, string machineName)
        {
            MeasurementKind = measurementKind;
            EquipmentKind = equipmentKind;
            CloseOnLoad = closeOnLoad;
            MachineName = machineName;
        }

        public TestBrowserConfigurationEventArgs(Dictionary<string, bool> channelsInCompareView)
        {
            ChannelsInComapareViewListBox = channelsInCompareView;
        }

        public string MeasurementKind { get; private set; }

        public string EquipmentKind { get; private set; }

        public bool CloseOnLoad { get; private set; }

        public string MachineName { get; private set; }

        public Dictionary<string, bool> ChannelsInComapareViewListBox { get; private set; }
    }

    /// <summary>A request to open a test file.</summary>
    public class OpenTestFileEventArgs : EventArgs
    {
        public OpenTestFileEventArgs(string path)
        {
            Path = path;
        }

        public string Path { get; private set; }
    }

    /// <summary>Names a channel.</summary>
    public class ChannelNameEventArgs : EventArgs
    {
        public ChannelNameEventArgs(string channelName)
        {
            ChannelName = channelName;
        }

        public string ChannelName { get; private set; }
    }
}
