using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Data;
using System.Windows.Input;
using Meltazo.Calibration;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    class LanguageSelectionVM : BindableBase
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="LanguageSelectionVM"/> class.
        /// </summary>
        public LanguageSelectionVM()
        {
            //
            // Commands
            this.SelectCommand = new DelegateCommand(HandleSelectLanguage);

            //
            // Populate Culture Codes
            this.PopulateLanguages();
        }
        #endregion

        #region Interface

        #region Events

        /// <summary>
        /// Occurs when [language selection complete].
        /// </summary>
        public event EventHandler<LanguageSelectionEventArgs> LanguageSelectionComplete;

        #endregion

        #region Public Properties

        public ICollectionView Languages { get; private set; }

        /// <summary>
        /// Gets the select command.
        /// </summary>
        /// <value>The select command.</value>
        public ICommand SelectCommand { get; private set; }

        #endregion

        #endregion

        #region Private Methods

        /// <summary>
        /// Raises the selection event with the current item's code and culture.
        /// </summary>
        void HandleSelectLanguage()
        {
            if (LanguageSelectionComplete != null)
                LanguageSelectionComplete(this, new LanguageSelectionEventArgs(m_selectedCode, m_selectedCulture));
        }

        /// <summary>
        /// Handles the CurrentChanged event of the Languages control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        void Languages_CurrentChanged(object sender, EventArgs e)
        {
            // Items that are not LanguageCode, or a null current item, keep the previous
            // selection.
            LanguageCode lib = Languages.CurrentItem as LanguageCode;
            if (lib != null)
            {
                m_selectedCode = lib.Code;
                m_selectedCulture = lib.CultureCode;
            }
        }

        /// <summary>
        /// Populates (Culture) Languages
        /// </summary>
        void PopulateLanguages()
        {
            // The list holds only English, so the selector always offers a single choice.
            List<LanguageCode> LanguageCodes = new List<LanguageCode>();
            //Hard Code to prevent reference of items not installing
            LanguageCodes.Add(new LanguageCode { Code = 1033, Name = "English", CultureCode = "en" });

            // Create view of languages
            this.Languages = new ListCollectionView(LanguageCodes);
            // The view is created with its first item current, before this handler is attached, so
            // CurrentChanged does not fire for that item and the handler is called once here to
            // record it.
            this.Languages.CurrentChanged += this.Languages_CurrentChanged;
            this.Languages_CurrentChanged(this.Languages, EventArgs.Empty);
        }
        #endregion

        #region Internal Data

        int m_selectedCode;
        string m_selectedCulture;
        #endregion
    }
}
