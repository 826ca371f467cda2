/*
 * Holds the data capture column headings and raises collection-changed notices so views rebuild
 * their columns. Adding columns, any property change on an added column and
 * InvalidateDataCaptureHeadings each raise an Add notice carrying the whole Items list, while
 * removing the error-channel columns raises Reset.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using Meltazo.Calibration.Jalvifen.Views.Behaviours;
using Meltazo.Calibration.Jalvifen.Views.Controls;
using System.ComponentModel;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class ObservableDataCaptureColumnsCollection : ObservableCollection<IDataCaptureHeading>
    {
        /// <summary>
        /// The column is subscribed to so that its later property changes also re-raise the notice.
        /// </summary>
        public void AddErrorChannelColumn(IDataCaptureHeading column)
        {
            Guard.ArgumentNotNull(column);
            this.Items.Add(column);
            column.PropertyChanged += ErrorChannelPropertyChanged;
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, this.Items));
        }

        /// <summary>
        /// All columns are added without notices, and one notice is raised at the end.
        /// </summary>
        public void AddErrorChannelColumnRange(IEnumerable<IDataCaptureHeading> columns)
        {
            Guard.ArgumentNotNull(columns);

            foreach (IDataCaptureHeading column in columns)
            {
                this.Items.Add(column);
                column.PropertyChanged += ErrorChannelPropertyChanged;
            }


            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, this.Items));
        }

        /// <summary>
        /// Items of a collection built with the default constructor is a List, which allows
        /// RemoveAll; only ErrorChannel headings are removed and every other heading stays.
        /// </summary>
        public void ClearErrorChannelColumns()
        {
            (this.Items as List<IDataCaptureHeading>).RemoveAll(x => x.HeaderType == DataCaptureHeaderType.ErrorChannel);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        void ErrorChannelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, this.Items));
        }

        public void InvalidateDataCaptureHeadings()
        {
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, this.Items));
        }
    }
}
