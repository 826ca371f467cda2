/*
 * Drives the registration form shown before installation: it collects name, company, email,
 * country, marketing and improvement-programme choices into a UserRegistration and validates the
 * text fields through the error dictionary of ErrorHandledViewModelBase. The install command is
 * enabled only when the form is complete and free of errors. On construction it reloads details
 * saved by an earlier run from a file under the local application data folder and preselects the
 * country of the current UI culture. Running the install command writes the details back to that
 * file and then raises InstallExecute with the chosen products; cancelling raises ExitInitiated
 * instead. Every setter that can change the result of CanInstall calls RaiseCanExecuteChanged so
 * the bound button refreshes.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using CustomMBA.Model;
using System.Net.Mail;
using System.Threading;

namespace CustomMBA.ViewModels
{
  public class RegistrationVM : ErrorHandledViewModelBase
  {
    #region Consts

    private const string COMPANY_DIRECTORY = "Meltazo plc";
    private const string PRODUCT_DIRECTORY = "CARTO";
    private const string REGISTRATION_FILENAME = "RegistrationDetails";
    
    #endregion

    #region Fields


    private StrongRefDelegateCommand m_installCommand;
    private StrongRefDelegateCommand m_cancelCommand;
    private bool m_acceptedTerms;
    private UserRegistration m_details;
    private ListCollectionView m_countryList;
    private bool m_installing;

    #endregion

    #region Constructors

    public RegistrationVM()
    {
      // The commands are created before anything else because setters used later in the
      // constructor, such as RipOptIn and CountryName, call RaiseCanExecuteChanged on them.
      m_installCommand = new StrongRefDelegateCommand(HandleInstallCommand, CanInstall);
      m_cancelCommand = new StrongRefDelegateCommand(HandleCancelCommand, CanCancel);
      OpenLicenceAgreement = new DelegateCommand(HandleOpenLicenceAgreement);
  
      // A fresh UserRegistration is created first so the details are never null when no saved file
      // exists; a saved file replaces it wholesale.
      m_details = new UserRegistration();

      //populate registration details from previous install values
      string defaultFilePath = Path.Combine(DetermineFolderPath(), REGISTRATION_FILENAME);
      if (File.Exists(defaultFilePath))
      {
        var data = File.ReadAllText(defaultFilePath);
        m_details = UserRegistration.DeserializeObject(data);
      }

      // Countries are populated after the details are loaded because selecting the current country
      // writes CountryName into m_details, which can overwrite a country read from the saved file.
      PopulateCountries();

      m_installCommand.RaiseCanExecuteChanged();
      RaisePropertyChanged("IsMeltazoDomain");
      // Users on the MELTAZO domain are opted in by default; others must choose, and the empty
      // check keeps Install disabled until they do.
      if (!IsOutsideMeltazoDomain)
      {
        RipOptIn = true;
        RaisePropertyChanged("RipOptIn");
      }
      m_installing = false;
      m_cancelCommand.RaiseCanExecuteChanged();
    }

    #endregion

    #region Events

    public event EventHandler<InstallExecuteEventArgs> InstallExecute;
    public event EventHandler ExitInitiated = delegate { };
    internal event InstallerViewMessageDelegate FeedbackMessage;
    internal event FeatureSelectionChangedDelegate FeatureSelectionChanged;

    #endregion

    #region Properties

    public bool IsCancelled { get; private set; }

    /// <summary>
    /// Returns the same folder as DetermineFolderPath, creating it first if needed; only saving
    /// needs this, since loading merely checks whether the file exists.
    /// </summary>
    private string SetupGlobalAppDataPath()
    {
      string path = DetermineFolderPath();


      if (!Directory.Exists(path))
      {
        Directory.CreateDirectory(path);
      }

      return path;
    }

    

    

    
    private static string DetermineFolderPath()
    {
      return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                          COMPANY_DIRECTORY, PRODUCT_DIRECTORY);
    }

    #region OpenLicence Command

    public ICommand OpenLicenceAgreement { get; private set; }

    private void HandleOpenLicenceAgreement()
    {
        System.Diagnostics.Process.Start(GetLocalisedResource());
    }
    #endregion

    #region Install Command


    public ICommand InstallCommand
    {
      get { return m_installCommand; }
    }

    /// <summary>
    /// Every condition must hold, e.g. terms accepted, no validation errors and all text fields
    /// filled but RipOptIn still null makes AnyEmptyFields true, so Install stays disabled;
    /// unticking both product options also disables it.
    /// </summary>
    private bool CanInstall()
    {
      return AcceptedLicenceTerms && !HasErrors && !AnyEmptyFields() && (InstallXL80 || InstallXM60);
    }

    #endregion

    #region Cancel Command

    public ICommand CancelCommand
    {
      get { return m_cancelCommand; }
    }

    private bool CanCancel()
    {
      return !m_installing;
    }

    #endregion

    #endregion

    #region Private Methods

    private void HandleInstallCommand()
    {
      // Install is no longer cancellable.
      m_installing = true;
      m_cancelCommand.RaiseCanExecuteChanged();

      try
      {
        // Saving goes through SetupGlobalAppDataPath so the folder exists before writing; any
        // existing file is deleted and the serialized details written in full.
        string path = Path.Combine(SetupGlobalAppDataPath(), REGISTRATION_FILENAME);

        if (File.Exists(path))
        {
          File.Delete(path);
        }

        string src = UserRegistration.SerializeObject(m_details);

        using (StreamWriter writer = new StreamWriter(path))
        {
          writer.Write(src);
          writer.Flush();
        }

        // InstallExecute is raised only after the file is written, so a failure to save stops the
        // install request and is reported through FeedbackMessage instead, with Failure set.
        if (this.InstallExecute != null)
        {
            this.InstallExecute(this, new InstallExecuteEventArgs() { InstallXM60 = this.InstallXM60, InstallXL80 = this.InstallXL80 });
        }

      }
      catch (Exception ex)
      {
        if (this.FeedbackMessage != null)
        {
          this.FeedbackMessage(this, new InstallerViewMessageArgs() { Exception = ex, Message = Properties.Resources.Message_RegistrationSetupFailure, Failure = true });
        }
      }
    }

    void HandleCancelCommand()
    {
        // Cancel is possible, but not while the main installation is in progress
        IsCancelled = true;
        // ExitInitiated starts with an empty delegate, so it can be raised without a null check.
        ExitInitiated(this, EventArgs.Empty);
    }
    #endregion

  #region Private properties
                
    private string CARTOAppDataFolder { get; set; }

    public bool IsOutsideMeltazoDomain
    {
      // The comparison ignores case: "meltazo" or "Meltazo" count as inside the domain.
      get { return String.Compare(Environment.UserDomainName, "MELTAZO", true, CultureInfo.InvariantCulture) != 0; }
    }

    public bool IsManualInstall { get; set; }

    private bool m_installXM60 = true;

    /// <summary>
    /// Both product options default to true; their setters refresh the install command but raise no
    /// property change.
    /// </summary>
    public bool InstallXM60
    {
      get { return m_installXM60; }
      set
      {
        m_installXM60 = value;
        m_installCommand.RaiseCanExecuteChanged();
      }
    }

    private bool m_installXL80 = true;

    public bool InstallXL80
    {
      get { return m_installXL80; }
      set 
      {
        m_installXL80 = value; 
        m_installCommand.RaiseCanExecuteChanged();
      }
    }

    public bool AcceptedLicenceTerms
    {
      get { return m_acceptedTerms; }
      set
      {
        m_acceptedTerms = value;
        m_installCommand.RaiseCanExecuteChanged();
      }
    }

  #region Registration Details

  public System.ComponentModel.ICollectionView CountryList
  {
    get { return m_countryList; }
  }

  public string UserEmailId
  {
    get { return m_details.EmailAddress; }
    set
    {
      // The value is stored before validation, so invalid text is kept while an error is recorded
      // under this property's name; an ArgumentException, such as the one MailAddress throws for
      // an empty address, shows its own message, while any other exception, such as a
      // FormatException for a badly formed address, shows the generic invalid-address message.
      try
      {
        m_details.EmailAddress = value;
        ValidateEmailAddress(value); 
        RemoveErrors();
      }
      catch (ArgumentException ex)
      {
        IncludeErrors(new List<string> { ex.Message });
      }
      //Do not limit to address format exceptions, unknown numbers of exceptions may be thrown that we do not want to propagate further
      catch(Exception)
      {
        IncludeErrors(new List<string> { Properties.Resources.Validation_InvalidEmailAddress });
      }
      RaisePropertyChanged("HasErrors");
      m_installCommand.RaiseCanExecuteChanged();
    }
  }

  /// <summary>
  /// Marketing consent does not affect CanInstall, so this setter neither validates nor refreshes
  /// the command.
  /// </summary>
  public bool MarketingSelected
  {
    get { return m_details.MarketingAccepted; }
    set {  m_details.MarketingAccepted = value; }
  }

  public string UserName
  {
    get { return m_details.Name; }
    set
    {
      try
      {
        m_details.Name = value;
        ValidateString(value); 
        RemoveErrors();
      }
      catch (ArgumentException ex)
      {
        IncludeErrors(new List<string> { ex.Message });
      }
      RaisePropertyChanged("HasErrors");
      m_installCommand.RaiseCanExecuteChanged();
    }
  }

  public string UserCompanyName
  {
    get { return m_details.Company; }
    set
    {
      try
      {
        m_details.Company = value;
        ValidateString(value);
        RemoveErrors();
      }
      catch (ArgumentException ex)
      {
        IncludeErrors(new List<string> { ex.Message });
      }
      RaisePropertyChanged("HasErrors");
      m_installCommand.RaiseCanExecuteChanged();
    }
  }

  public string CountryName
  {
    get { return m_details.Country; }
    set 
    {
      m_details.Country = value;
      m_installCommand.RaiseCanExecuteChanged();
    }
  }

  public bool? RipOptIn
  {
    get { return m_details.MeltazoImprovementProgrammeOptIn; }
    set 
    { 
      m_details.MeltazoImprovementProgrammeOptIn = value;
      RaisePropertyChanged("RipOptIn");
      m_installCommand.RaiseCanExecuteChanged();
      // A null choice is reported to FeatureSelectionChanged as not installing the Analytics
      // feature, while AnyEmptyFields still treats null as unanswered.
      if (this.FeatureSelectionChanged != null)
        this.FeatureSelectionChanged(this, new FeatureSelectionChangedArgs() { FeatureName = "Analytics", Install = value.HasValue ? (bool)value : false });

    }
  }

  #endregion

  #endregion

  #region Countries

  private void PopulateCountries()
  {
    // Many specific cultures share a region, e.g. en-CA and fr-CA both give Canada with the same
    // display name, so the key-and-value comparer keeps one entry; sorting first orders the list
    // by English name.
    var cl = GetListOfCountryNames().OrderBy(c => c.Key).Distinct(new KeyValuePairComparer());
    m_countryList = new ListCollectionView(cl.ToList());
    // The handler is attached after the view is built, so only later moves of the current item,
    // including the one in SetCurrentCountry, write CountryName.
    m_countryList.CurrentChanged += new EventHandler(m_countryList_CurrentChanged);
    SetCurrentCountry();
  }


  private static List<KeyValuePair<string, string>> GetListOfCountryNames()
  {
    List<KeyValuePair<string, string>> lstCountry = new List<KeyValuePair<string, string>>();
    // Only specific cultures are used because RegionInfo needs a culture tied to a region; entries
    // whose display name is blank after trimming are skipped.
    foreach (CultureInfo ci in CultureInfo.GetCultures(CultureTypes.SpecificCultures))
    {
      try
      {
        RegionInfo ri = new RegionInfo(new CultureInfo(ci.Name, false).Name);
          KeyValuePair<string, string> kvp = new KeyValuePair<string, string>
            (ri.EnglishName.ToString(), ri.DisplayName.ToString());
          // Filter out blank entries
          if (!string.IsNullOrEmpty(kvp.Value.Trim()))
            lstCountry.Add(kvp);
        }
      catch (Exception)
      {
        throw;
      }
    }
    return lstCountry;
  }

  private void m_countryList_CurrentChanged(object sender, EventArgs e)
  {
    // The key, which is the English name, is what gets stored, so the saved country does not
    // depend on the UI language.
    KeyValuePair<string, string> country = (KeyValuePair<string, string>)m_countryList.CurrentItem;
    CountryName = country.Key;
  }

  /// <summary>
  /// Method for default national settings to the form. It is retrived from users 
  /// system (CurrentUI Culture) 
  /// </summary>
  private void SetCurrentCountry()
  {
    CultureInfo info = CultureInfo.CurrentUICulture;
    // SetCurrentCountry looks up the region by LCID; a culture with no region, e.g. a neutral one,
    // leaves no country pre-selected.
    RegionInfo ri;
    try
    {
      ri = new RegionInfo(new CultureInfo(info.Name,false).LCID);
    }
    catch (ArgumentException)
    {
      return;
    }
    KeyValuePair<string, string> c = new KeyValuePair<string, string>
      (ri.EnglishName.ToString(),ri.DisplayName.ToString());
    
    // Contains compares the pair by key and value, so a match needs the same English and display
    // names as built in GetListOfCountryNames; with no match this method selects nothing.
    if (m_countryList.Contains(c))
    {
      m_countryList.MoveCurrentTo(c);
    }
  }



  private static void ValidateString(string val)
  {
    // Allow empty string
    if (string.IsNullOrEmpty(val))
    {
      return;
    }

    // Must not contain characters outside 8-bit range
    if (IsNotAscii(val))
    {
      throw new ArgumentException(Properties.Resources.Validation_InvalidASCIICharacters);
    }

    if (val.Contains('>') || val.Contains('<'))
    {
      throw new ArgumentException(Properties.Resources.Validation_InvalidCharacters);
    }

  }

  public static bool IsNotAscii(string input)
  {
    // Any character above 255 fails: é (233) passes but Ł (321) is rejected.
    return input.Any(c => c > 255);
    
  }

  /// <summary>
  /// Validates an email address for invalid characters and format.
  /// </summary>
  /// <param name="val">The email address to validate</param>
  private static void ValidateEmailAddress(string val)
  {
    // Must not contain characters outside 8-bit range
    if (IsNotAscii(val))
    {
      throw new ArgumentException(Properties.Resources.Validation_InvalidASCIICharacters);
    }

    // The MailAddress object is discarded; it is built only so that a malformed or empty address
    // throws, which the UserEmailId setter turns into an error.
    new MailAddress(val);
  }

  #endregion

  #region Help

    /// <summary>
    /// Returns the path for the localised licence resource
    /// </summary>
    private string GetLocalisedResource()
    {
      string resourceFileNameMask = "licence";
      char[] seperator = { '-' };
      string helpFileLocation = string.Empty;

      // Suffix with language_locale and extension.
      const string FILE_EXTENSION = ".htm";
      // Lookup order for UI culture fr-CA: Licences\licence-fr-CA.htm beside the executing
      // assembly, then the parent culture's licence-fr.htm, then the first .htm whose name
      // contains licence-fr, and finally licence.htm.
      string localisedResourcePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\\Licences";
      string currentLocalData = System.Threading.Thread.CurrentThread.CurrentUICulture.Name;
 
      helpFileLocation = localisedResourcePath + "\\" + resourceFileNameMask + "-" + currentLocalData + FILE_EXTENSION;
      FileInfo localeHelpFile = new FileInfo(helpFileLocation);

      // Test specific UI culture first.
      if (!localeHelpFile.Exists)
      {
        // Test specific UI culture-parent next
        // Suffix with the language_locale.parent and extension.
        if (Thread.CurrentThread.CurrentUICulture.Parent != null)
        {
          string helpParent = Thread.CurrentThread.CurrentUICulture.Parent.Name;

          helpFileLocation = localisedResourcePath + "\\" + resourceFileNameMask + "-" + helpParent + FILE_EXTENSION;
          localeHelpFile = new FileInfo(helpFileLocation);
        }
      }

      // Test implied language name.
      if (!localeHelpFile.Exists)
      {
        // Test the language only - if it is not null.
        string[] languageName = currentLocalData.Split(seperator);
        // Split always returns at least one element, so this branch runs whenever the earlier
        // tries failed; if the scan finds nothing, helpFileLocation still names the missing
        // parent-culture file and the fallback applies.
        if (languageName.Length > 0)
        {
          string matchPattern = resourceFileNameMask + "-" + languageName[0];
          string fileName = string.Empty;

          DirectoryInfo localeHelpFolder = new DirectoryInfo(localisedResourcePath);
          if (localeHelpFolder != null && localeHelpFolder.Exists)
          {  
            foreach (FileInfo hf in localeHelpFolder.GetFiles("*" + FILE_EXTENSION))
            {
              if (hf.Name.Contains(matchPattern))
              {
                fileName = hf.Name;
                helpFileLocation = localisedResourcePath + "\\" + fileName;
                break;
              }
            }
          }

          // Check fallback pattern.
          if (!new FileInfo(helpFileLocation).Exists)
          {
            helpFileLocation = localisedResourcePath + "\\" + resourceFileNameMask + FILE_EXTENSION;
          }
        }
      }

      return helpFileLocation;
    }


    #endregion
    private bool AnyEmptyFields()
    {
        // Whitespace-only text counts as empty, and an unanswered improvement-programme choice
        // (null) counts as an empty field too.
        return string.IsNullOrWhiteSpace(this.UserEmailId)
            || string.IsNullOrWhiteSpace(this.UserName)
            || string.IsNullOrWhiteSpace(this.UserCompanyName)
            || string.IsNullOrWhiteSpace(this.CountryName)
            || !this.RipOptIn.HasValue;
    }
  }
}
