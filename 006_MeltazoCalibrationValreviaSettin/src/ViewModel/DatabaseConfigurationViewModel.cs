using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using System.Windows.Data;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
  /// <summary>
  /// Holds the list of test-data database servers as view models. AvailableConfigs mirrors
  /// m_databaseConfigService.AvailableConfigs index for index, which remove and selection rely on.
  /// </summary>
  public class DatabaseConfigurationViewModel : BindableBase
  {
    #region Members

    private readonly IUnityContainer m_container;

    private readonly IDatabaseConfigurationService m_databaseConfigService;

    private readonly bool m_isUsingLocalFile;

    private readonly IModalDialogService m_modalDialogService;

    private readonly IStringService m_stringService;

    private readonly IEnumerable<ITestRepository> m_testRepositorySet;

    private NetworkServerConfigurationViewModel m_addNewViewModel;

    private List<string> m_availableDatabaseTypes;

    private NetworkServerConfigurationViewModel m_currentConfigViewModel;

    #endregion

    /// <summary>
    /// Initializes a new instance of the <see cref="DatabaseConfigurationViewModel"/> class.
    /// </summary>
    /// <param name="container">The container.</param>
    /// <param name="isUsingLocalFile">if set to <c>true</c> [is using local file].</param>
    /// <exception cref="System.ArgumentNullException">The container is null.</exception>
    public DatabaseConfigurationViewModel(IUnityContainer container, bool isUsingLocalFile)
    {
      Guard.ArgumentNotNull(container, "container");

      m_container = container;

      m_databaseConfigService = container.Resolve<IDatabaseConfigurationService>();

      m_modalDialogService = container.Resolve<IModalDialogService>();

      m_stringService = container.Resolve<IStringService>();

      m_testRepositorySet = container.ResolveAll<ITestRepository>();

      m_isUsingLocalFile = isUsingLocalFile;

      // Must run before LoadConfigurations, because every server view model is built with
      // m_availableDatabaseTypes.
      PopulateDatabaseVersions();

      LoadConfigurations(isUsingLocalFile);

      this.SaveCommand = new DelegateCommand(this.HandleSave);
      this.AddCommand = new DelegateCommand(this.HandleAdd);
      this.RemoveCommand = new DelegateCommand(this.HandleRemove, this.CanRemove);
    }

    #region Properties

    /// <summary>
    /// Gets the add command,Will Trigger the add command.
    /// </summary>
    /// <value>The add command.</value>
    public ICommand AddCommand { get; private set; }

    /// <summary>
    /// Gets the add new view model.
    /// </summary>
    /// <value>The add new view model.</value>
    public NetworkServerConfigurationViewModel AddNewViewModel
    {
      get
      {
        return m_addNewViewModel;
      }
    }

    /// <summary>
    /// Gets the available configs.
    /// </summary>
    /// <value>The available configs.</value>
    public ListCollectionView AvailableConfigs { get; private set; }

    /// <summary>
    /// Gets or sets the available database versions.
    /// </summary>
    /// <value>The available database versions.</value>
    public ListCollectionView AvailableDatabaseVersions { get; set; }

    /// <summary>
    /// Gets the current config view model.
    /// </summary>
    /// <value>The current configuration view model.</value>
    public NetworkServerConfigurationViewModel CurrentConfigViewModel
    {
      get
      {
        return m_currentConfigViewModel;
      }

      set
      {
        m_currentConfigViewModel = value;
        if (m_currentConfigViewModel != null)
        {
          // The fixed Id marks the local settings entry, so it never counts as a network server,
          // and neither does an entry without an address.
          if (m_currentConfigViewModel.NetworkAddress == null || m_currentConfigViewModel.Id == new Guid("D2DF443F-2B05-4468-8E10-88D48A133253")) // remove local settings incase check them. 
          {
            this.IsOneNetworkServerExist = false;
          }
          else
          {
            this.IsOneNetworkServerExist = true;
          }
        }

        // Both notifications are raised even when value is null, in which case
        // IsOneNetworkServerExist keeps its previous value.
        OnPropertyChanged(() => this.IsOneNetworkServerExist);

        OnPropertyChanged(() => this.CurrentConfigViewModel);
      }
    }

    /// <summary>
    ///   Gets or sets a value indicating whether the current configuration is a network server.
    /// </summary>
    public bool IsOneNetworkServerExist { get; set; }

    /// <summary>
    /// Gets or sets the remove command <see cref="DelegateCommand"/>.
    /// </summary>
    /// <value>
    /// The remove command.
    /// </value>
    public DelegateCommand RemoveCommand { get; set; }

    /// <summary>
    /// Gets a value indicating whether [remove server].
    /// </summary>
    /// <value>
    /// <c>true</c> if [remove server]; otherwise, <c>false</c>.
    /// </value>
    public bool RemoveServer { get; private set; }

    /// <summary>
    /// Gets the save command.
    /// </summary>
    /// <value>
    /// The save command.
    /// </value>
    public ICommand SaveCommand { get; private set; }

    #endregion

    #region Methods

    private void AddNewViewModel_ConfigurationAdded(object sender, EventArgs e)
    {
      var vm = sender as NetworkServerConfigurationViewModel;

      // Called before the null check, so a sender that is not a
      // NetworkServerConfigurationViewModel is dereferenced in SameMachineIsAdded.
      if (SameMachineIsAdded(vm))
      {
        return;
      }

      if (vm != null)
      {
        this.AvailableConfigs.AddNewItem(vm);
        this.AvailableConfigs.CommitNew();
      }

      // Adding saves at once, so the service list is rebuilt from the view's source collection.
      this.SaveCommand.Execute(null);
    }

    private void AvailableDatabaseVersions_CurrentChanged(object sender, EventArgs e)
    {
      var currentSelectedValue = this.AvailableDatabaseVersions.CurrentItem as string;

      if (currentSelectedValue != null)
      {
        // Throws if no current configuration is set when the version selection changes.
        this.CurrentConfigViewModel.DatabaseType = currentSelectedValue;
      }
    }

    private bool CanRemove()
    {
      return true;
    }

    /// <summary>
    /// Gets the current server.
    /// </summary>
    /// <param name="currentItemId">Current Item's Id.</param>
    private void GetCurrentServer(Guid currentItemId)
    {
      // If the removed entry was the service's current one, the current view model is rebuilt
      // from the first remaining entry; otherwise it is rebuilt from the service's Current.
      if (m_databaseConfigService.Current.Id != currentItemId)
      {
        foreach (var config in m_databaseConfigService.AvailableConfigs)
        {
          if (config.Id == m_databaseConfigService.Current.Id)
          {
            this.CurrentConfigViewModel = new NetworkServerConfigurationViewModel(m_availableDatabaseTypes, m_stringService, m_databaseConfigService.Current);
            break;
          }
        }
      }
      else if (m_databaseConfigService.AvailableConfigs.Count > 0)
      {
        this.CurrentConfigViewModel = new NetworkServerConfigurationViewModel(m_availableDatabaseTypes, m_stringService, m_databaseConfigService.AvailableConfigs[0]);
      }

      // Selects the row by position in the service list, which only works while both lists keep
      // the same order.
      for (int i = 0; i < m_databaseConfigService.AvailableConfigs.Count; i++)
      {
        if (m_databaseConfigService.AvailableConfigs[i].Id == CurrentConfigViewModel.Id)
        {
          this.AvailableConfigs.MoveCurrentToPosition(i);
          break;
        }
      }

      // Same local-entry rule as the CurrentConfigViewModel setter, applied here without going
      // through the setter, so no change notification is raised.
      if (CurrentConfigViewModel.NetworkAddress == null || m_currentConfigViewModel.Id == new Guid("D2DF443F-2B05-4468-8E10-88D48A133253")) // remove local settings incase check them. 
      {
        this.IsOneNetworkServerExist = false; // false means one network server config valid in the list populated except local. Used to check at mainview model if any other network server is configured. 
      }
      else
      {
        this.IsOneNetworkServerExist = true;
      }
    }

    private void HandleAdd()
    {
      // The dialog view is resolved by registration name, so the name must match the registration
      // in the container.
      var view = m_container.Resolve<IView>("NetworkMachineConfigurationView");

      m_addNewViewModel = new NetworkServerConfigurationViewModel(m_availableDatabaseTypes, m_stringService, new TestRepositoryConfig());

      // The handler is attached to each new view model and never detached; the view model reports
      // back through ConfigurationAdded when the user confirms.
      m_addNewViewModel.ConfigurationAdded += new EventHandler(AddNewViewModel_ConfigurationAdded);

      view.DataContext = m_addNewViewModel;

      m_modalDialogService.ShowDialog(view as System.Windows.Controls.UserControl, true, null);
    }

    /// <summary>
    /// Handles the remove.
    /// </summary>
    private void HandleRemove()
    {
      if (this.AvailableConfigs.CurrentItem == null)
      {
        return;
      }

      this.RemoveServer = true;

      // A second view over the same source list finds the selected item's index in the unfiltered,
      // unsorted source.
      ListCollectionView collView = new ListCollectionView((System.Collections.IList)(this.AvailableConfigs.SourceCollection as System.Collections.Generic.List<NetworkServerConfigurationViewModel>));

      List<NetworkServerConfigurationViewModel> AvailableServerSettings = (this.AvailableConfigs.SourceCollection as System.Collections.Generic.List<NetworkServerConfigurationViewModel>);

      collView.MoveCurrentTo(this.AvailableConfigs.CurrentItem);
      Guid currentItemId = (collView.CurrentItem as NetworkServerConfigurationViewModel).Id;
      int currentPosition = collView.CurrentPosition;
      // The same index is removed from both lists so that they stay aligned.
      AvailableServerSettings.RemoveAt(currentPosition);
      m_databaseConfigService.AvailableConfigs.RemoveAt(currentPosition);

      this.AvailableConfigs.Refresh();

      GetCurrentServer(currentItemId);

      this.SaveCommand.Execute(null);
    }

    /// <summary>
    /// Handles the save.
    /// </summary>
    private void HandleSave()
    {
      SaveTheAvailableNetWorkServers();
    }

    /// <summary>
    /// Loads all available confgiurations.
    /// </summary>
    private void LoadConfigurations(bool isUsingLocalFile)
    {
      List<NetworkServerConfigurationViewModel> availableServerSettings = new List<NetworkServerConfigurationViewModel>();

      // Load must fill the service lists before the view models are built from them.
      m_databaseConfigService.Load(isUsingLocalFile);

      foreach (var config in m_databaseConfigService.AvailableConfigs)
      {
        NetworkServerConfigurationViewModel vm = new NetworkServerConfigurationViewModel(m_availableDatabaseTypes, m_stringService, config);
        availableServerSettings.Add(vm);
      }

      this.AvailableConfigs = new ListCollectionView(availableServerSettings);
      this.CurrentConfigViewModel = new NetworkServerConfigurationViewModel(m_availableDatabaseTypes, m_stringService, m_databaseConfigService.Current);

      // Selects the stored current entry only when type, short name, address and Id all match; if
      // none match, the view's default selection stays.
      for (int i = 0; i < m_databaseConfigService.AvailableConfigs.Count; i++)
      {
        if (m_databaseConfigService.AvailableConfigs[i].DatabaseType == CurrentConfigViewModel.DatabaseType &&
          m_databaseConfigService.AvailableConfigs[i].ShortName == CurrentConfigViewModel.ShortName &&
          m_databaseConfigService.AvailableConfigs[i].NetworkAddress == CurrentConfigViewModel.NetworkAddress &&
          m_databaseConfigService.AvailableConfigs[i].Id == CurrentConfigViewModel.Id)
        {
          this.AvailableConfigs.MoveCurrentToPosition(i);
          break;
        }
      }
    }

    /// <summary>
    /// Populate Database verions and add event for availableDatabaseVersions.
    /// </summary>
    private void PopulateDatabaseVersions()
    {
      // If no repositories are resolved the list stays null and the ListCollectionView below is
      // built from null.
      if (m_testRepositorySet != null)
      {
        m_availableDatabaseTypes = new List<string>();

        for (int i = 0; i < m_testRepositorySet.Count(); i++)
        {
          var testRepository = m_testRepositorySet.ElementAt(i);

          // Repository types from the Persistence.Repositories namespace are always offered;
          // HaresnapePlugin or Persistence types are offered only when they are the only
          // repository registered.
          if (testRepository.ToString().Contains("Meltazo.Calibration.Valrevia.Persistence.Repositories") || (m_testRepositorySet.Count() == 1 && (testRepository.ToString().Contains("Meltazo.Calibration.Valrevia.HaresnapePlugin") || (testRepository.ToString().Contains("Meltazo.Calibration.Valrevia.Persistence")))))
          {
            m_availableDatabaseTypes.Add(testRepository.ToString());
          }
        }
      }

      this.AvailableDatabaseVersions = new ListCollectionView(m_availableDatabaseTypes);
      this.AvailableDatabaseVersions.CurrentChanged += new EventHandler(AvailableDatabaseVersions_CurrentChanged);
    }

    /// <summary>
    /// Sames the machine is added.
    /// </summary>
    /// <returns>A value indicating whether a view model of the same machine is already added</returns>
    private bool SameMachineIsAdded(NetworkServerConfigurationViewModel vm)
    {
      List<NetworkServerConfigurationViewModel> availableServerSettings = new List<NetworkServerConfigurationViewModel>();
      availableServerSettings.AddRange(this.AvailableConfigs.SourceCollection.OfType<NetworkServerConfigurationViewModel>());

      var sameMachineIsAdded = false;

      for (int i = 0; i < availableServerSettings.Count; i++)
      {
        // Only the stored values are lowered and trimmed, so the new entry's address and short
        // name must already be lower-case and trimmed to match.
        string machineDetails = availableServerSettings[i].NetworkAddress == null ? string.Empty : availableServerSettings[i].NetworkAddress.ToLower().Trim();
        // A stored entry with a null ShortName throws here.
        if (vm.NetworkAddress == machineDetails && vm.ShortName == availableServerSettings[i].ShortName.ToLower().Trim())
        {
          sameMachineIsAdded = true;
          break;
        }
      }

      return sameMachineIsAdded;
    }

    /// <summary>
    /// Save all of the network servers currently stored.
    /// </summary>
    private void SaveTheAvailableNetWorkServers()
    {
      // The service list is cleared and rebuilt in view order, so the view's source collection is
      // the only copy of what gets saved.
      m_databaseConfigService.RemoveAll();
      foreach (NetworkServerConfigurationViewModel vm in this.AvailableConfigs.SourceCollection)
      {
        TestRepositoryConfig serverSetting = new TestRepositoryConfig();

        serverSetting.NetworkAddress = vm.NetworkAddress;

        // An entry without a network address is saved without a short name.
        if (!string.IsNullOrWhiteSpace(serverSetting.NetworkAddress))
        {
          serverSetting.ShortName = vm.ShortName;
        }

        serverSetting.DatabaseType = vm.DatabaseType;
        serverSetting.Id = vm.Id;

        m_databaseConfigService.AddConfig(serverSetting);
      }

      // When running from a local file the list is only kept in memory and is not written back.
      if (!m_isUsingLocalFile)
      {
        m_databaseConfigService.Save(false);
      }
    }

    #endregion
  }
}
