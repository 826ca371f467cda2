/*
 * Observable collection that can add or replace many items while raising one set of change notices
 * instead of one per item.
 */
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class SmartCollection<T> : ObservableCollection<T>
    {
        public SmartCollection() : base() { }

        public SmartCollection(IEnumerable<T> collection) : base(collection) { }

		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		public SmartCollection(List<T> list) : base(list) { }

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public void AddRange(IEnumerable<T> range)
        {
            foreach (var item in range)
            {
                this.Items.Add(item);
            }

            this.OnPropertyChanged(new PropertyChangedEventArgs("Count"));
            this.OnPropertyChanged(new PropertyChangedEventArgs("Item[]"));
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Clearing Items directly raises nothing, so the notices from AddRange cover both the
        /// clear and the additions.
        /// </summary>
        public void Reset(IEnumerable<T> range)
        {
            this.Items.Clear();
            this.AddRange(range);
        }
    }
}
