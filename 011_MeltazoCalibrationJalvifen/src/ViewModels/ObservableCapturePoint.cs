/*
 * Holds one capture point's target and its per-channel errors for binding, re-raising a change
 * notice for Errors whenever that list changes, and picks a default channel from the errors.
 */
using System.Collections.ObjectModel;
using System.Linq;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class ObservableCapturePoint : ViewModelBase
    {
        public ObservableCapturePoint()
        {
            Errors = new ObservableCollection<ChannelError>();
            Errors.CollectionChanged += Errors_CollectionChanged;
        }

        /// <summary>
        /// Any add, remove or reset in Errors raises PropertyChanged for Errors, so bindings on the
        /// property itself refresh.
        /// </summary>
        private void Errors_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            RaisePropertyChanged("Errors");
        }

        TargetMeasurement m_target;
        public TargetMeasurement Target { get=>m_target; set { m_target = value; RaisePropertyChanged("Target"); } }
        public ObservableCollection<ChannelError> Errors { get; private set; }

        /// <summary>
        /// Prefers the first linear channel, falls back to the first error, and gives null when
        /// Errors is empty.
        /// </summary>
        public ChannelError DefaultChannel
        {
            get
            {
                return Errors.FirstOrDefault(x => IsLinear(x.ChannelName))
                       ?? Errors.FirstOrDefault();
            }
        }

        /// <summary>
        /// A channel is linear when its name is a letter, then T, then the same letter: XTX is
        /// linear, XTY is not.
        /// </summary>
        private static bool IsLinear(string name)
        {
            var axis = name.Substring(0, 1);
            var expected = axis + "T" + axis;
            return name == expected;
        }
    }
}
