/*
 * Base for view models that raise INotifyPropertyChanged. The event starts with an empty handler,
 * so RaisePropertyChanged can invoke it without a null check.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class ViewModelBase : INotifyPropertyChanged
    {
        #pragma warning disable CA1003 // Use generic event handler instances
        public event PropertyChangedEventHandler PropertyChanged = (a, b) => { };
        #pragma warning restore CA1003 // Use generic event handler instances

        /// <summary>
        /// CallerMemberName fills in the caller's name: a call from a Name property setter raises
        /// the event with "Name".
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            PropertyChanged(this, new PropertyChangedEventArgs(method));
        }
    }
}
