using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Microsoft.Practices.Prism.ViewModel;

namespace CustomMBA.ViewModels
{
    /// <summary>
    /// Base for view models that report per-property validation through INotifyDataErrorInfo, keyed
    /// by the property name supplied by CallerMemberName.
    /// </summary>
    public class ErrorHandledViewModelBase : NotificationObject, INotifyDataErrorInfo, INotifyPropertyChanged
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            // The event is initialised with an empty delegate, so it is never null and needs no
            // check here.
            this.PropertyChanged(this, new PropertyChangedEventArgs(method));
        }

        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        #region Instance Variables

        /// <summary>
        /// A dictionary of errors.
        /// </summary>
        private IDictionary<String, IList<String>> m_validationErrors;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance 
        /// </summary>
        public ErrorHandledViewModelBase()
        {
            this.m_validationErrors = new Dictionary<String, IList<String>>();
        }
        #endregion

        #region INotifyDataErrorInfo implementation

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected void IncludeErrors(IEnumerable<String> errors, [CallerMemberName] string caller = "")
        {
            IList<String> errorList = new List<String>(errors);

            if (this.m_validationErrors.ContainsKey(caller))
            {
                this.m_validationErrors[caller] = errorList;
            }
            else
            {
                this.m_validationErrors.Add(caller, errorList);
            }
            this.RaiseErrorsChanged(caller);
        }

        /// <summary>
        /// Remove any errors for the given property.
        /// </summary>
        /// <param name="caller">Name of the property</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected void RemoveErrors([CallerMemberName] string caller = "")
        {
            // ErrorsChanged is raised only when an entry was actually removed, avoiding redundant
            // notifications.
            if (this.m_validationErrors.Remove(caller))
            {
                this.RaiseErrorsChanged(caller);
            }
        }

        /// <summary>
        /// Raise the <see cref="ErrorsChanged"/> event for
        /// the given property.
        /// </summary>
        /// <param name="caller">Name of the property.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaiseErrorsChanged([CallerMemberName] string caller = "")
        {
            if (this.ErrorsChanged != null)
            {
                this.ErrorsChanged(this, new DataErrorsChangedEventArgs(caller));
            }
        }

        /// <summary>
        /// Return the errors for the given property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>List of property errors.</returns>
        public System.Collections.IEnumerable GetErrors(string propertyName)
        {
            if (this.m_validationErrors.ContainsKey(propertyName))
            {
                return this.m_validationErrors[propertyName];
            }
            return null;
        }

        /// <summary>
        /// Is there one or more errors
        /// </summary>
        public bool HasErrors
        {
            // True while any property holds an entry, even an entry holding an empty error list.
            get
            {
                return this.m_validationErrors.Count > 0;
            }
        }

        /// <summary>
        /// Called when errors have changed.
        /// </summary>
        public event System.EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;
        #endregion
    }
}
