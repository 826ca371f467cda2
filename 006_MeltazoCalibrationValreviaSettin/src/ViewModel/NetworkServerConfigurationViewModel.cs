/*
 * A view model for editing one network machine's repository settings (short name, network address
 * and database type), seeded from a config object. The name and address setters validate through
 * ValidateString, which throws before the field is stored, so a bad value never replaces the old
 * one. The names of failed properties go into a shared error list, and IsMachineValueCorrect
 * returns to true only once that list is empty. Selections in the database versions view are
 * written into DatabaseType. Apply is enabled only when both name and address are non-empty; it
 * sets a fresh Id, requests the view to close and raises ConfigurationAdded, while cancel only
 * requests the close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
    public class NetworkServerConfigurationViewModel : BindableBase, ICloseableView
    {
        private readonly DelegateCommand m_applyChangesCommand;
        private readonly ICommand m_cancelMachineConfigurationCommand;
        private readonly List<string> m_errorList;
        private readonly IStringService m_stringService;
        private string m_databaseType;
        private string m_networkAddress;
        private bool m_requestViewClose;
        private string m_shortName;

        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public NetworkServerConfigurationViewModel(List<string> databaseVersions, IStringService stringService, TestRepositoryConfig config)
        {
            Guard.ArgumentNotNull(databaseVersions, "databaseVersions");
            Guard.ArgumentNotNull(stringService, "stringService");
            Guard.ArgumentNotNull(config, "config");

            Id = config.Id;
            m_shortName = config.ShortName;
            m_networkAddress = config.NetworkAddress;
            m_databaseType = config.DatabaseType;

            DatabaseVersions = new ListCollectionView(databaseVersions);
            DatabaseVersions.CurrentChanged += DatabaseVersions_CurrentChanged;
            
            m_stringService = stringService;
            m_applyChangesCommand = new DelegateCommand(HandleApplyChangesCommand, CanApplyChanges);
            m_cancelMachineConfigurationCommand = new DelegateCommand(HandleCancelChangesCommand);

            // With no network address in the config, the short name is replaced by the localized
            // "MyPc" string, even if the config supplied one.
            if (string.IsNullOrEmpty(m_networkAddress))
            {
                m_shortName = m_stringService.GetString("MyPc"); 
            }

            // The constructor assigns the backing fields directly rather than through the
            // validating setters, so nothing touches this list before it exists.
            m_errorList = new List<string>();
        }

        public event EventHandler ConfigurationAdded = (e, j) => { };

        public ICommand ApplyChangesCommand
        {
            get { return m_applyChangesCommand; }
        }

        public ICommand CancelMachineConfigurationCommand
        {
            get { return m_cancelMachineConfigurationCommand; }
        }

        public string DatabaseType
        {
            get
            {
                return m_databaseType;
            }
            set
            {
                if(m_databaseType != value)
                {
                    m_databaseType = value;
                    OnPropertyChanged(() => DatabaseType);
                }
            }
        }

        public ICollectionView DatabaseVersions
        {
            get; 
            private set;
        }

        public Guid Id { get; set; }

        /// <summary>
        /// Set to true by apply and to false by cancel, so the owner of the view can tell the two
        /// closes apart.
        /// </summary>
        public bool IsCurrentChangesAreRequired { get; set; }

        public bool IsMachineValueCorrect { get; set; }

        public string NetworkAddress
        {
            get
            {
                return m_networkAddress;
            }
            set
            {
                try
                {
                    // Any earlier failure for this property is cleared first, so a valid value
                    // removes a stale error.
                    RemoveTheValidationError("NetworkAddress");
                    ValidateString(value);
                    m_networkAddress = value;
                    OnPropertyChanged(() => NetworkAddress);
                    RemoveTheValidationError("NetworkAddress");
                    ClearTheValidationError();
                    // CanApplyChanges depends on this value, so bound buttons must re-query it.
                    m_applyChangesCommand.RaiseCanExecuteChanged();
                }
                catch (Exception)
                {
                    // The property is marked as failing and the exception is rethrown, so the
                    // caller sees the rejection.
                    m_errorList.Add("NetworkAddress");
                    throw;
                }
            }
        }

        public bool RequestViewClose
        {
            get
            {
                return m_requestViewClose;
            }
            set
            {
                m_requestViewClose = value;
                OnPropertyChanged(() => RequestViewClose);
            }
        }

        public string ShortName
        {
            get { return m_shortName; }
            set
            {
                try
                {
                    RemoveTheValidationError("ShortName");
                    ValidateString(value);
                    m_shortName = value;
                    OnPropertyChanged(() => ShortName);
                    RemoveTheValidationError("ShortName");
                    ClearTheValidationError();
                    m_applyChangesCommand.RaiseCanExecuteChanged();
                }
                catch (Exception)
                {
                    m_errorList.Add("ShortName");
                    throw;
                }
            }
        }

        public string Title
        {
            get { return "Network Machine Configuration"; }
        }

        private static bool Validate(string value)
        {
            // Null, empty and whitespace-only values count as valid here, and CanApplyChanges
            // blocks only the null and empty ones.
            if (string.IsNullOrWhiteSpace(value))
            {
                return true;
            }

            //Only allow spaces, digits, non accentuated alphabetic and the following special chars @._-
            var pattern = new Regex("^[a-zA-Z0-9_@. -]*$");
            // Trimming happens only inside this check. Surrounding spaces do not count toward the
            // 255 limit, and the setter still stores the untrimmed text: 255 letters plus a
            // trailing space passes.
            value = value.Trim();

            // For example, "lab-pc.local" matches the pattern, but "pc#1" fails because of the
            // '#'.
            if (value.Length > 255 || !pattern.IsMatch(value))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only emptiness is checked here, because the setters already refuse values in the wrong
        /// format.
        /// </summary>
        private bool CanApplyChanges()
        {
            if (string.IsNullOrEmpty(NetworkAddress) || string.IsNullOrEmpty(ShortName))
            {
                return false;
            }

            return true;
        }

        private void ClearTheValidationError()
        {
            // The flag is set back to true only when no property remains in the error list, but
            // the notification is raised either way.
            if (m_errorList.Count == 0)
            {
                IsMachineValueCorrect = true;
            }

            OnPropertyChanged(() => IsMachineValueCorrect);
        }

        private void DatabaseVersions_CurrentChanged(object sender, EventArgs e)
        {
            // A selection change on an empty type with no current item stores the fixed Mongo
            // repository name.
            if (string.IsNullOrEmpty(DatabaseType) && DatabaseVersions.CurrentItem == null)
            {
                DatabaseType = "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository";
            }
            else
            {
                // Otherwise the selected item's ToString() becomes the database type.
                DatabaseType = DatabaseVersions.CurrentItem.ToString();
            }
        }

        private void HandleApplyChangesCommand()
        {
            // A new Guid replaces the Id copied from the config on every apply.
            Id = Guid.NewGuid();
            RequestViewClose = true;
            IsCurrentChangesAreRequired = true;
            // The event is raised after the close request and the flag are set, so handlers see
            // IsCurrentChangesAreRequired as true.
            ConfigurationAdded(this, EventArgs.Empty);
        }

        private void HandleCancelChangesCommand()
        {
            RequestViewClose = true;
            IsCurrentChangesAreRequired = false;
        }

        private void RemoveTheValidationError(string propertyName)
        {
            for (var i = 0; i < m_errorList.Count; i++)
            {
                if (m_errorList[i] == propertyName)
                {
                    m_errorList.RemoveAt(i);
                }
            }
        }

        private void ValidateString(string testString)
        {
            if (!Validate(testString))
            {
                // The flag and its notification are raised before the throw, so the view shows the
                // error even though the value is not stored.
                IsMachineValueCorrect = false;
                OnPropertyChanged(() => IsMachineValueCorrect);
                throw new ArgumentException(m_stringService.GetString("StringNotInCorrectFormat")); 
            }
        }
    }
}
