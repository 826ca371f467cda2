/*
 * Collects observable capture points and fans event subscriptions out to the points: ErrorsChanged
 * and PropertyChanged handlers are attached to every point present when the subscription is made.
 * It also carries the target and error units, the selected channel and an ISO 10360 flag, raising
 * UnitChanged or ChannelChanged when those are set, and adds batches of points with one Reset
 * notice.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class ObservableCapturePointCollection : ObservableCollection<ObservableCapturePoint>, INotifyPropertyChanged
    {
        /// <summary>
        /// Only points already in the collection get the handler; points added later do not, so
        /// subscribe after filling it. Removing walks the current points the same way.
        /// </summary>
        public event NotifyCollectionChangedEventHandler ErrorsChanged
        {
            add
            {
                foreach (var item in this.Items)
                    item.Errors.CollectionChanged += value;
            }
            remove
            {
                foreach (var item in this.Items)
                    item.Errors.CollectionChanged -= value;
            }
        }


        /// <summary>
        /// Hides the collection's own PropertyChanged: subscribers get each point's property
        /// changes, not the collection's notices. Because the class lists INotifyPropertyChanged
        /// again, subscriptions made through that interface also land here.
        /// </summary>
        public new event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                foreach (var item in this.Items)
                    item.PropertyChanged += value;
            }
            remove
            {
                foreach (var item in this.Items)
                    item.PropertyChanged -= value;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void InsertRange(IEnumerable<ObservableCapturePoint> items)
        {
            Guard.ArgumentNotNull(items, "items");

            CheckReentrancy();

            foreach (var i in items)
                this.Items.Add(i);

            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        IUnit m_targetUnit;
        public IUnit TargetUnit { get => m_targetUnit;
            set {
                m_targetUnit = value;
                UnitChanged(this, new System.ComponentModel.PropertyChangedEventArgs("TargetUnit"));
            } }
        /// <summary>
        /// Both events start with an empty handler, so the setters can invoke them without a null
        /// check; they fire on every set, even with an unchanged value.
        /// </summary>
        public event PropertyChangedEventHandler UnitChanged = (a, b) => { };

        IUnit m_errorUnit;
        public IUnit ErrorUnit
        {
            get => m_errorUnit;
            set {
                m_errorUnit = value;
                UnitChanged(this, new PropertyChangedEventArgs("ErrorUnit"));
            }
        }

        string m_selectedChannel;
        public string SelectedChannel
        {
            get => m_selectedChannel;
            set {
                m_selectedChannel = value;
                ChannelChanged(this, EventArgs.Empty);
            }
        }
        public event EventHandler ChannelChanged = (a, b) => { };

        public bool IsIso10360 { get; set; }
    }
}
