/*
 * Adds INotifyDataErrorInfo to the base view model, with one shared dictionary of error lists
 * keyed by property name. The helpers take the key from [CallerMemberName], so a property setter
 * that calls IncludeErrors or RemoveErrors files or clears errors under its own name, which is the
 * name a binding passes to GetErrors. Each change raises ErrorsChanged for that key, and HasErrors
 * reflects whether any key is present.
 */
using Meltazo.Calibration.Jalvifen.Infrastructure;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    /// <summary>
    /// ViewModel to extend core ViewModel with a prettier way of adding errors and revalidating
    /// </summary>
    public class ErrorHandledViewModelBase : ViewModelBase, INotifyDataErrorInfo
    {
        public ErrorHandledViewModelBase()
        {
            m_validationErrors = new Dictionary<string, IList<string>>();
        }

        /// <summary>
        /// All errors are added to a common storage area
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected void IncludeErrors(IEnumerable<string> errors, [CallerMemberName] string caller = "")
        {
            // Copying the errors means later changes to the source sequence don't leak in. A new
            // set replaces the old one for that key rather than adding to it.
            IList<string> newErrorSet = new List<string>(errors);
            if (m_validationErrors.ContainsKey(caller))
            {
                m_validationErrors[caller] = newErrorSet;
            }
            else
            {
                // An empty sequence still adds a key, which makes HasErrors true with no messages.
                m_validationErrors.Add(caller, newErrorSet);
            }

            RaiseErrorsChanged(caller);
        }

        /// <summary>
        /// All errors are removed from common storage area
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected void RemoveErrors([CallerMemberName] string caller = "")
        {
            // Raises the event only when an entry actually existed, so clearing a valid property
            // again is silent.
            if (m_validationErrors.Remove(caller))
            {
                RaiseErrorsChanged(caller);
            }
        }

        protected void RemoveAllErrors()
        {
            // Iterates a snapshot of the keys, because removing from a Dictionary while
            // enumerating its Keys throws InvalidOperationException.
            foreach (var fieldDescription in new List<string>(m_validationErrors.Keys))
            {
                if (m_validationErrors.Remove(fieldDescription))
                {
                    RaiseErrorsChanged(fieldDescription);
                }
            }
        }

        /// <summary>
        /// Relay the common storage to the consumer of the ViewModel
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public IDictionary<string, IList<string>> AllErrors { get { return m_validationErrors; } }

        /// <summary>
        /// Exposed live through AllErrors, so edits made there bypass ErrorsChanged.
        /// </summary>
        private IDictionary<string, IList<string>> m_validationErrors;

        #region INotifyDataErrorInfo

        public IEnumerable GetErrors(string propertyName)
        {
            // Returns null for a property with no entry. A null propertyName makes ContainsKey
            // throw ArgumentNullException.
            if (m_validationErrors.ContainsKey(propertyName))
            {
                return m_validationErrors[propertyName];
            }

            return null;
        }

        public bool HasErrors { get { return m_validationErrors.Count > 0; } }

        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaiseErrorsChanged([CallerMemberName] string caller = "")
        {
            // The null-conditional call avoids an exception when nothing is subscribed.
            ErrorsChanged?.Invoke(this, new DataErrorsChangedEventArgs(caller));
        }

        public event System.EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;

        #endregion
    }
}
