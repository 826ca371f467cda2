/*
 * Drives a paged test browser. It gets test headers from the current repository as every header, a
 * quick text search or a structured query, drops those carrying a deleted system tag, orders them
 * and shows one page at a time through a CollectionViewSource whose filter counts items with
 * m_index. Paging is tracked twice: the 1-based m_pageNumber bound to the page box and the 0-based
 * CurrentPageIndex read by ViewFilter, and each page move rebuilds the view so the filter counts
 * again from zero. A selection change pushes the selected test id into the plugin arguments and
 * rebuilds the tags common to all selected tests; in channel-browser mode it also rebuilds the
 * channel list. Tagging, deletion, import, export and sorting work through the repository and then
 * reload through RefreshCommandHandler or LoadAllTests, with IsLoading and the busy indicator
 * driving the status line and the cancel command.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using ProgressChangedEventArgs = Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers.ProgressChangedEventArgs;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.QueryModule.Commands;
//using Meltazo.Calibration.Valrevia.QueryModule.Misc;
//using Meltazo.Calibration.Valrevia.QueryModule.Views;
using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;

namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    public class TestBrowserViewModel : Searchable, ITestsBrowser
    {
        #region Fields
        private readonly DelegateCommand m_addTagCommand;
        private readonly IBusyWindowIndicator m_busyWindowIndicator;
        private readonly DelegateCommand m_cancelCommand;
        private readonly IUnityContainer m_container;
        private readonly IDatabaseConfigurationService m_databaseConfigurationService;
        private readonly DelegateCommand m_deleteCommand;
        private readonly DelegateCommand m_loadCommand;
        private readonly IModalDialogService m_modalDialogService;
        private readonly IOpenFileDialogService m_openFileDlgService;
        private readonly DelegateCommand m_openTestFileCommand;
        private readonly IPluginArguments m_pluginArguments;
        private readonly DelegateCommand<object> m_removeTagCommand;
        private readonly IStringService m_stringService;
        private readonly ITestRepositoryProvider m_testRepoProvider;
        /// <summary>
        /// Tags shared by every selected test, each with its own remove command; rebuilt by
        /// GetCommonTagsForSelectedTests whenever the selection is reassigned.
        /// </summary>
        private ObservableCollection<TagData> m_allTags;
        private bool m_areTagsAvailable;
        /// <summary>
        /// When true, selecting a test lists its channels and LoadTest raises AddInCompareViewEvent
        /// instead of LoadTestEvent; LoadTest may switch it on briefly while handling a load error.
        /// </summary>
        private bool m_channelBrowser;
        private ListCollectionView m_channels;
        /// <summary>
        /// Column of the last sort; a different column resets m_sortingOrder so the first sort on a
        /// new column comes out ascending.
        /// </summary>
        private string m_columnName;
        /// <summary>
        /// Zero-based page index used by ViewFilter; the page shown to the user is this plus one.
        /// </summary>
        private int m_currentPageIndex;
        private TestHeader m_currentTest;
        private bool m_isTagVisible = true;
        private ICollectionView m_headers;
        /// <summary>
        /// Running position counter that ViewFilter reads and advances for each item; it must be
        /// zero before a new view is built, or the page window shifts.
        /// </summary>
        private int m_index;
        private bool m_isLoading;
        /// <summary>
        /// Number of headers left after deleted ones are dropped, across all pages;
        /// CalculateTotalPages divides it by m_itemPerPage.
        /// </summary>
        private int m_itemcount;
        private int m_itemPerPage;
        private ITest m_loadedTest;
        /// <summary>
        /// Set by CanSearchOnEnter once a quick filter has been typed, so Enter stays enabled after
        /// the box is emptied.
        /// </summary>
        private bool m_previousQuickSearch;
        private string m_quickSearchFilter;
        private bool m_requestViewClose;
        private Guid m_selectedTestId = Guid.Empty;
        private IList m_selectedTests;
        private ListSortDirection m_sortingOrder;
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Filter tag passed to the constructor; LoadTest compares it with "battersby" and "angst"
        /// to decide how a load error is reported.
        /// </summary>
        private string m_systemFilterTag;
        private ObservableCollection<string> m_tagNames;
        private ListCollectionView m_tags;
        private Visibility m_tagsVisibility;
        private string m_tagText;
        /// <summary>
        /// Full filtered and ordered header list behind the current result; page moves rebuild the
        /// view from it without querying the repository again.
        /// </summary>
        private IEnumerable<TestHeader> m_testDocuments;
        private int m_totalPage;
        /// <summary>
        /// One-based page number behind the page box; the Show*Page methods write it directly, and
        /// GetFilteredTests raises the PageNumber notification afterwards.
        /// </summary>
        private int m_pageNumber = 1;
        private string m_statusMsg = "";
        #endregion

        #region  Events

        /// <summary>
        /// Event to load the selected test.
        /// </summary>
        public event EventHandler<LoadTestEventArgs> LoadTestEvent;


        /// <summary>
        /// Event to load the selected tests in Battersby compare view
        /// </summary>
        public event EventHandler<LoadInCompareViewEventArgs> AddInCompareViewEvent;


        /// <summary>
        /// Both events start with an empty handler, so they can be raised without a null check.
        /// </summary>
        public event EventHandler BusyEvent = delegate { };
        public event EventHandler CancelEvent = delegate { };

        public event EventHandler<OpenTestFileEventArgs> OpenTestFileEvent;

        /// <summary>
        /// Carries progress view models: RequestViewClose false with a status text while an export
        /// or import runs, true once the work ends.
        /// </summary>
        public event EventHandler<ProgressChangedEventArgs> ProgressChangedEvent;
        #endregion

        #region Constructor

        /// <summary>
        /// Resolves its services from the container and wires the commands. m_testRepoProvider and
        /// m_stringService must be set before SetExportImportTestCommands, which hands the current
        /// TestRepository and the string service to the export and import commands.
        /// </summary>
        public TestBrowserViewModel(IUnityContainer container, IPluginArguments pluginArgumentsInstance, string filterTag, bool channelBrowser = false) : base(container)
        {
            Guard.ArgumentNotNull(container, "container");

            m_testRepoProvider = container.Resolve<ITestRepositoryProvider>();
            // A change of repository resets searches and reloads through
            // TestRepoProvider_CurrentChanged; RequestClose and CancelCommandHandler detach this
            // handler.
            m_testRepoProvider.CurrentChanged += TestRepoProvider_CurrentChanged;

            m_systemFilterTag = filterTag;

            var openFileDlgService = container.Resolve<IOpenFileDialogService>();
            var saveFileDlgService = container.Resolve<ISaveFileDialogService>();
            var modalDlgService = container.Resolve<IModalDialogService>();
            m_busyWindowIndicator = container.Resolve<IBusyWindowIndicator>();
            m_stringService = container.Resolve<IStringService>();
            m_databaseConfigurationService = container.Resolve<IDatabaseConfigurationService>();

            var eventAggregator = container.Resolve<IEventAggregator>();

            // set the private variable.
            m_pluginArguments = pluginArgumentsInstance;

            m_container = container;
            m_selectedTests = new List<TestHeader>();

            // Records per page come from settings when positive, otherwise 25; OnSettingsChanged
            // updates the value later.
            if (SettingsManager.Instance != null && SettingsManager.Instance.RecordsPerPage > 0)
            {
                m_itemPerPage = SettingsManager.Instance.RecordsPerPage;
            }
            else
            {
                m_itemPerPage = 25;
            }

            // Create the load command
            m_loadCommand = new DelegateCommand(LoadTest, CanLoadTest);

            // Create commands.

            m_openTestFileCommand = new DelegateCommand(OpenTestFile);
          
            // Cancel is enabled only while nothing is loading; the IsLoading setter re-queries it.
            m_cancelCommand = new DelegateCommand(CancelCommandHandler, CanCancel);
            m_deleteCommand = new DelegateCommand(HandleDelete, CanDelete);
            RefreshCommand = new DelegateCommand(RefreshCommandHandler);

            m_addTagCommand = new DelegateCommand(AddTagToTests);
            m_removeTagCommand = new DelegateCommand<object>(RemoveTagFromTest);              

            SetExportImportTestCommands(openFileDlgService, saveFileDlgService, modalDlgService);

            m_openFileDlgService = openFileDlgService;
            m_modalDialogService = modalDlgService;
            m_channelBrowser = channelBrowser;

            // The paging commands' CanExecute checks compare m_pageNumber with TotalPage, so they
            // are re-queried wherever either value changes (the PageNumber setter,
            // HandleSelectionChanged, GetFilteredTests).
            SearchCommand = new DelegateCommand(SearchHandler, CanApplyAdvancedSearch);
            ClearSearchCommand = new DelegateCommand(ClearSearchHandler, CanClearSearch);
            SearchTextOnEnterCommand = new DelegateCommand(SearchHandlerOnEnterCommand, CanSearchOnEnter);
            SearchTestsOnEnterCommand = new DelegateCommand(SearchTestsHandlerOnEnterCommand, CanGoOtherPage);
            NextCommand = new DelegateCommand(NextCommandHandler, CanApplyNextCommand);
            PreviousCommand = new DelegateCommand(PreviousCommandHandler, CanApplyPreviousCommand);
            FirstCommand = new DelegateCommand(FirstCommandHandler, CanApplyFirstCommand);
            LastCommand = new DelegateCommand(LastCommandHandler, CanApplyLastCommand);
            m_tagsVisibility = Visibility.Collapsed;

            // The settings subscription lets a change of records per page re-page the list; the
            // token is kept in m_subToken.
            if (eventAggregator != null)
            {
                SettingsChangedEvent appEvent = eventAggregator.GetEvent<SettingsChangedEvent>();

                if (appEvent != null)
                    m_subToken = appEvent.Subscribe(OnSettingsChanged);
            }
        }
        #endregion

        #region ITestsBrowser Members

        public ICommand AddTagCommand
        {
            get { return m_addTagCommand; }
        }

        public ObservableCollection<TagData> AllTags
        {
            get { return m_allTags; }
            set 
            {
                m_allTags = value;
                OnPropertyChanged(() => AllTags);            
            }
        }

        public string AngstNoticeMsg1
        {
            get { return m_stringService.GetString("AngstUIText1"); }
        }

        public string AngstNoticeMsg2
        {
            get { return m_stringService.GetString("AngstUIText2"); }
        }
        
        public bool AreTagsAvailable
        {
            get { return m_areTagsAvailable; }
            set
            {
                m_areTagsAvailable = value;
                OnPropertyChanged(() => AreTagsAvailable);
            }
        }

        /// <summary>
        /// When true, SetChannelsForSelectedTest marks every channel of the selected test as
        /// selected.
        /// </summary>
        public bool AutoSelectSingleChannel { get; set; }

        public ICommand CancelCommand
        {
            get { return m_cancelCommand; }
        }

        public ICollectionView Channels
        {
            get { return m_channels; }
            set
            {
                // Only a ListCollectionView is kept; any other view type is stored as null.
                m_channels = value as ListCollectionView; OnPropertyChanged("Channels");
            }
        }

        /// <summary>
        /// Selection state keyed by channel display name, copied into new channel selectors when a
        /// test has more than one channel.
        /// </summary>
        public Dictionary<string, bool> ChannelsInCompareView { get; set; }

        public int CurrentPage
        {
            // Displayed page is the zero-based index plus one, which is why the CurrentPageIndex
            // setter raises the CurrentPage notification.
            get { return m_currentPageIndex + 1; }
        }

        public int CurrentPageIndex
        {
            get
            {
                return m_currentPageIndex;
            }
            set
            {
                m_currentPageIndex = value;
                OnPropertyChanged("CurrentPage");
            }
        }


        /// <summary>
        /// Gets or sets the current test.
        /// </summary>
        public TestHeader CurrentTest
        {
            get { return m_currentTest; }
            set 
            { 
                m_currentTest = value;
                OnPropertyChanged(()=> CurrentTest);            
            }
        }

        public ICommand DeleteCommand
        {
            get { return m_deleteCommand; }
        }

        public ICommand ExportToDatabaseCommand { get; private set; }

        public ICommand ExportToFilesCommand { get; private set; }      

        public DelegateCommand FirstCommand { get; private set; }

        public bool HasChannelBrowser
        {
            get
            {
                return m_channelBrowser;
            }
            set
            {
                m_channelBrowser = value;
                OnPropertyChanged("HasChannelBrowser");

            }
        }

        public ICommand ImportFromDatabaseCommand { get; private set; }

        public bool IsImportExportSupported
        {
            get
            {
                // Computed from the current repository on each read;
                // TestRepoProvider_CurrentChanged raises its notification when the repository
                // changes.
                return TestRepository != null && TestRepository is ISupportImportExport<Guid>;
            }
        }

        public bool IsLoading
        {
            get { return m_isLoading; }
            set
            {
                // Notifications and the cancel command are refreshed only on a real change, but
                // the status text is recomputed on every assignment, so setting false again still
                // refreshes the counts after a load.
                if (value != m_isLoading)
                {
                    m_isLoading = value;
                    if (m_cancelCommand != null)
                        m_cancelCommand.RaiseCanExecuteChanged();
                    OnPropertyChanged("IsLoading");
                    OnPropertyChanged("IsReady");
                }
                UpdateStatus();
                OnPropertyChanged("StatusMessage");
            }
        }

        public bool IsReady
        {
            get
            {
                return !m_isLoading;
            }
        }

        public bool IsTaggingSupported
        {
            get
            {
                // True only when a repository is current and it implements ISupportTagging<Guid>.
                return TestRepository != null && TaggingRepo != null;
            }
        }

        public bool IsTagVisible
        {
            get
            {
                return m_isTagVisible;
            }

            set
            {
                m_isTagVisible = value;
                OnPropertyChanged(() => IsTagVisible);
            }
        }

        public DelegateCommand LastCommand { get; private set; }

        public ICommand LoadTestCommand
        {
            get { return m_loadCommand; }
        }

        public DelegateCommand NextCommand { get; private set; }      

        public ICommand OpenTestFileCommand
        {
            get { return m_openTestFileCommand; }
        }

        public string PageNumber
        {
            // Read and written with the invariant culture; int.Parse throws on non-numeric text,
            // and the catch rethrows it unchanged.
            get { return m_pageNumber.ToString(CultureInfo.InvariantCulture); }
            set
            {
                try
                {
                    // The field is stored and the paging commands re-queried before
                    // ValidatePageNumberError runs, so an out-of-range value stays stored when
                    // that check throws; the navigation buttons are already disabled for it by
                    // then.
                    m_pageNumber = int.Parse(value, CultureInfo.InvariantCulture);
                    FirstCommand.RaiseCanExecuteChanged();
                    PreviousCommand.RaiseCanExecuteChanged();
                    NextCommand.RaiseCanExecuteChanged();
                    LastCommand.RaiseCanExecuteChanged();
                    ValidatePageNumberError(m_pageNumber);
                    OnPropertyChanged(() => PageNumber);
                }
                catch (Exception)
                {

                    throw;
                }
            }
        }

        public DelegateCommand PreviousCommand { get; private set; }

        public string QuickSearchFilter
        {
            get { return m_quickSearchFilter; }
            set
            {
                m_quickSearchFilter = value;
                OnPropertyChanged("QuickSearchFilter");
                // SearchTextOnEnterCommand's CanExecute reads this filter, so it is re-queried on
                // each change.
                SearchTextOnEnterCommand.RaiseCanExecuteChanged();
            }
        }

        public bool QuickSearchTextExist { get; set; }
        
        public ICommand RefreshCommand { get; private set; }

        public ICommand RemoveTagCommand
        {
            get { return m_removeTagCommand; }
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
                OnPropertyChanged("RequestViewClose");
            }
        }

        public DelegateCommand SearchTestsOnEnterCommand { get; private set; }

        public DelegateCommand SearchTextOnEnterCommand { get; private set; }

        public Guid SelectedTestId
        {
            get { return m_selectedTestId; }
            set
            {
                if (m_selectedTestId != value)
                {
                    m_selectedTestId = value;
                    OnPropertyChanged("SelectedTestId");
                }
            }
        }

        public string SelectedTestName { get; set; }

        /// <summary>
        /// Only assigning a collection runs HandleSelectionChanged; adding to or removing from the
        /// existing collection does not.
        /// </summary>
        public IList SelectedTests
        {
            get
            {
                return m_selectedTests;
            }
            set
            {
                m_selectedTests = value;
                HandleSelectionChanged();
            }
        }

        public Uri SelectedTestUri { get; set; }

        public string StatusMessage
        {
            get { return m_statusMsg; }
            set
            {
                m_statusMsg = value;
                OnPropertyChanged("StatusMessage");
            }
        }

        public ObservableCollection<string> TagNames
        {
            get { return m_tagNames; }
            // Stored without raising PropertyChanged.
            set
            {
                m_tagNames = value;
                return;
            }
        }

        public ICollectionView Tags
        {
            get { return m_tags; }
            set
            {
                // As with Channels, a value that is not a ListCollectionView is stored as null.
                m_tags = value as ListCollectionView;
                OnPropertyChanged("Tags");
            }
        }

        public Visibility TagsVisibility
        {
            get
            {
                return m_tagsVisibility;
            }
            set
            {
                m_tagsVisibility = value;
                OnPropertyChanged("TagsVisibility");
            }
        }

        public string TagText
        {
            get { return m_tagText; }
            set
            {
                m_tagText = value;
                OnPropertyChanged("TagText");
            }
        }

        public Visibility TestExists
        {
            get
            {
                // Visible only when a view exists and there is more than one page: 30 headers at
                // 25 per page give TotalPage 2 and show the pager, while 25 headers give 1 and
                // hide it. ValidatePageNumberError throws only while this is Visible.
                if (Tests != null)
                {
                    if (TotalPage > 1)
                    {
                        return Visibility.Visible;
                    }
                    return Visibility.Collapsed;
                }
                return Visibility.Collapsed;
            }
        }

        public ITestRepository TestRepository
        {
            // Read live from the provider, so each use sees the repository that is current at that
            // moment.
            get { return m_testRepoProvider.Current; }
        }

        public ICollectionView Tests
        {
            get
            {

                return m_headers;
            }
            set
            {
                // Setting the view also recomputes the status line through UpdateStatus.
                m_headers = value;
                OnPropertyChanged("Tests");
                UpdateStatus();
            }
        }

        public string Title
        {
            get { return "Test browser"; }
        }

        public int TotalPage
        {
            get { return m_totalPage; }
            set
            {
                m_totalPage = value;
                OnPropertyChanged("TotalPage");
            }
        }

        public CollectionViewSource ViewList { get; set; }

        public string ViewName
        {
            get { return "Test browser"; }
        }

        public int ViewRank
        {
            get { return 1; }
        }

        #endregion ITestsBrowser Members

        /// <summary>
        /// Null when the current repository does not implement tagging; tag operations check this
        /// first.
        /// </summary>
        private ISupportTagging<Guid> TaggingRepo
        {
            get { return TestRepository as ISupportTagging<Guid>; }
        }
             
        /// <summary>
        /// Loading a test needs exactly one selected test.
        /// </summary>
        public bool CanLoadTest()
        {
            return SelectedTests   != null && SelectedTests.Count == 1;
        }

        /// <summary>
        /// Executes the Filter on the loaded test headers.
        /// </summary>
        public void DisplaySearchResults()
        {
            // LoadAllTags returns at its first await, so the search may start before the tag list
            // is filled.
            this.LoadAllTags();
            this.SearchHandler();
        }

        /// <summary>
        /// This will build a list of the Tags that are assigned to the Selected Tests
        /// If multiple tags are assigned to the same set of tests then the list will contain those tags
        /// 
        /// </summary>
        public void GetCommonTagsForSelectedTests()
        {
            // A null selection leaves AllTags as it is; an empty selection gives numberOfChecks 0
            // and an empty AllTags.
            if (m_selectedTests == null)
            { return; }

            int numberOfChecks = m_selectedTests.Count;
            // Counts how many selected headers carry each tag name, using the dictionary's default
            // case-sensitive comparison. For three selected tests with "a" on all three and "b" on
            // two, only "a" reaches the count of 3 and is kept.
            var dict = new Dictionary<string, int>();

            foreach (TestHeader s in m_selectedTests)              
            {
                foreach (string tagname in s.Tags)
                {                  
                    if (!dict.ContainsKey(tagname))
                    {
                        dict.Add(tagname, 1);
                    }
                    else
                    {
                        dict[tagname]++;
                    }                                 
                }
            }           

            List<TagData> tagsToUse = new List<TagData>();

            foreach (KeyValuePair<string, int> d in dict)
            {
                if (d.Value == numberOfChecks)
                {
                    var data = new TagData(d.Key);
                    // Each common tag gets its own remove command, routed to RemoveTagFromTest.
                    data.RemoveCommand = new DelegateCommand<object>(RemoveTagFromTest);
                    tagsToUse.Add(data);
                }
            }

            // Replacing the collection raises the AllTags notification.
            AllTags = new ObservableCollection<TagData>(tagsToUse);
        }    

        /// <summary>
        /// Reloads every header and the tag list; both calls are async void, so this returns before
        /// the data arrives.
        /// </summary>
        public void LoadTestHeaders()
        {
            LoadAllTests();
            LoadAllTags();
        }

        // Note that the Refresh method does NOT reset the columns to default values
        public void RefreshCommandHandler()
        {
            // Refresh either with search criteria or all test headers

            if (!string.IsNullOrEmpty(SearchCriteria) || !string.IsNullOrEmpty(QuickSearchFilter) || (m_tags != null && m_tags.CurrentPosition >= 0))
            {
                // A tag counts as an active search when the tag view has any position of 0 or
                // more, and that includes the "Any" entry at 0. SearchHandler resets paging
                // itself.
                SearchHandler();
            }
            else
            {
                // The page number is reset here because the load path resets only m_index and
                // CurrentPageIndex.
                m_index = 0;
                CurrentPageIndex = 0;
                PageNumber = "1";
                LoadAllTests();
                LoadAllTags();
            }
        }

        /// <summary>
        /// Requests this instance to close.
        /// </summary>
        public void RequestClose()
        {
            // Reports a finished state with RequestViewClose true so the progress view can close,
            // then detaches from repository changes.
            IsLoading = false;
            var argument = new ProgressViewModel { RequestViewClose = true, Status = "Loaded" };
            if (ProgressChangedEvent != null)
                ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
            m_testRepoProvider.CurrentChanged -= TestRepoProvider_CurrentChanged;
        }

        public void ResetTestSelectionAndPluginArguments()
        {
            // Clearing the id and the plugin data together keeps the plugin from acting on a test
            // that is no longer selected.
            SelectedTestId = Guid.Empty;
            if (m_pluginArguments != null)
            {
                m_pluginArguments.Data = Guid.Empty;
            }
        }

        protected virtual void FirstCommandHandler()
        {
            ShowFirstPage();
        }

        /// <summary>
        /// Name and id follow CurrentTest, which the view binds, rather than the SelectedTests
        /// list; the list is used only for the common tags.
        /// </summary>
        protected virtual void HandleSelectionChanged()
        {
            // Keep the CurrentTest property synchronised with the SelectedTests list
            if (CurrentTest != null)
            {
                SelectedTestName = CurrentTest.Name;
                SelectedTestId = CurrentTest.Id;

                // The channel list is rebuilt only in channel-browser mode and only when the
                // header lists channels; otherwise the previous Channels value stays.
                if(CurrentTest.Channels != null && m_channelBrowser)
                {                    
                    SetChannelsForSelectedTest();
                }

            }
            else
            {
                SelectedTestName = null;
                SelectedTestId = Guid.Empty;
                Channels = null;
            }
            // When plugin arguments exist, they carry the selected test id, which is Guid.Empty
            // when nothing is current.
            if (m_pluginArguments != null)
            {
                m_pluginArguments.Data = SelectedTestId;
            }
            // Dispatcher.CurrentDispatcher belongs to the calling thread, and Invoke runs the
            // block synchronously there. Resetting PageNumber to CurrentPage reverts a typed but
            // unvisited page: on page 2 with "5" in the box, the box returns to "2" and the setter
            // re-validates it.
            Dispatcher.CurrentDispatcher.Invoke(new Action(() =>
            {
                m_loadCommand.RaiseCanExecuteChanged();
                m_deleteCommand.RaiseCanExecuteChanged();
                PageNumber = CurrentPage.ToString(CultureInfo.InvariantCulture);
                FirstCommand.RaiseCanExecuteChanged();
                PreviousCommand.RaiseCanExecuteChanged();
                NextCommand.RaiseCanExecuteChanged();
                LastCommand.RaiseCanExecuteChanged();
            }));

            // Get the common tags for the selected tests
            GetCommonTagsForSelectedTests(); 
        }

        protected virtual void LastCommandHandler()
        {
            ShowLastPage();
        }

        protected virtual void NextCommandHandler()
        {
            ShowNextPage();
        }

        /// <summary>
        /// Builds the paged view from a new result: it filters, counts, stores the list for paging
        /// and resets the selection. Callers pass headers already ordered, and that order is kept.
        /// </summary>
        protected virtual void PopulateTestList(IEnumerable<TestHeader> testDocuments)
        {
            // ViewFilter numbers items from m_index, so the count restarts at 0 before the new
            // view is created.
            m_index = 0;
            var list = new List<TestHeader>();
            foreach (var item in testDocuments)
            {
                // Headers with deleted or [SYS]deleted among their system tags are dropped before
                // counting, so they count toward neither the pages nor the status line.
                if (ValidateTestCritera(item))
                {
                    list.Add(item);
                }
            }
            // m_itemcount drives TotalPage; for example, 60 headers at 25 per page give 3 pages.
            m_itemcount = (from item in list select item).Count();
            GetTestsAfterPaging(list);

            // When a view already exists, Tests first points at the default view of the new source
            // and is then replaced by the source's own filtered view.
            if (Tests != null)
            {
                Tests = CollectionViewSource.GetDefaultView(ViewList.Source);
            }

            // Each new view gets its own sort subscription, so a column-header sort reaches
            // OnSortOrderChanged, which queries again and re-sorts the whole result.
            Tests = ViewList.View;
            ((INotifyCollectionChanged)Tests.SortDescriptions).CollectionChanged += OnSortOrderChanged;
            OnPropertyChanged(() => TestExists);

            if (CurrentTest != null)
            {
                CurrentTest = null;
            }
            // The new empty selection runs HandleSelectionChanged; with CurrentTest now null, that
            // clears the channel list and the common tags.
            SelectedTests = new ObservableCollection<TestHeader>();

            // Clears the view's current item so no row starts selected.
            Tests.MoveCurrentTo(null);
        }

        protected virtual void PreviousCommandHandler()
        {
            ShowPreviousPage();
        }

        /// <summary>
        /// Being async void, this hands no exception back to a caller. The finally block still ends
        /// the loading state when the header list comes back null and the method returns early.
        /// </summary>
        protected async void SearchHandler()
        {
            //Reset all the navigation properties when executed from main window 
            m_index = 0;
            CurrentPageIndex = 0;
            PageNumber = "1";

            // An applicable advanced search takes over from the quick search, so the quick filter
            // is emptied first and the Enter command re-queried.
            if (CanApplyAdvancedSearch())
            {
                // Clear the quick search entries on a new advanced search;
                QuickSearchFilter = string.Empty;
                m_previousQuickSearch = false;
                OnPropertyChanged("QuickSearchFilter");
                SearchTextOnEnterCommand.RaiseCanExecuteChanged();
            }

            try
            {
                IsTagVisible = false;
                m_busyWindowIndicator.ShowBusy(m_stringService.GetString("LoadingTests"));

                Task<IEnumerable<TestHeader>> task;

                // A non-empty quick filter wins over the advanced fields; otherwise the fields are
                // turned into a SearchQuery.
                if (!string.IsNullOrEmpty(QuickSearchFilter))
                    task = TestRepository.QuickSearch(QuickSearchFilter);
                else
                {
                    SearchQuery query = CreateSearchQuery();
                    task = m_testRepoProvider.Current.SearchAsync(query);
                }

                // IsLoading is set after the task starts, so the status line shows the loading
                // text while the task is awaited.
                IsLoading = true;

                // We are in an async context, so we can await
                await task;

                var testHeaders = task.Result;

                if (testHeaders == null) return;

                // Results are shown newest first.
                var testDocuments = testHeaders.OrderByDescending(header => header.Date);

                PopulateTestList(testDocuments);
                // SearchedState makes later tag edits reload through RefreshCommandHandler rather
                // than reloading every header.
                SearchedState = true;
                SearchCriteria = GetSearchCriteriaString();

                OnPropertyChanged("TestExists");
                if (CurrentTest != null)
                {
                    CurrentTest = null;
                }

                // When no quick search is active and none was used before, the base class search
                // state is updated as well.
                if (!CanSearchOnEnter())
                {
                    UpdateSearchState();
                }
            }
            finally
            {
                IsLoading = false;
                m_busyWindowIndicator.Close();
                IsTagVisible = true;
            }
        }

        /// <summary>
        /// Jumps to the page typed in the box, which CanGoOtherPage allows only for 1 to TotalPage.
        /// Page 3 gives index 2, so at 25 per page ViewFilter keeps items 50 to 74.
        /// </summary>
        protected virtual void SearchTestsHandlerOnEnterCommand()
        {
            m_currentPageIndex = m_pageNumber - 1;
            GetFilteredTests();
        }

        /// <summary>
        /// Tests the collection current changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        protected virtual void TestsCollectionCurrentChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Returns true to keep a header, and false when either spelling of the deleted system tag
        /// is present.
        /// </summary>
        protected virtual bool ValidateTestCritera(TestHeader test)
        {
            return !(test.SystemTags.Contains("deleted") || test.SystemTags.Contains("[SYS]deleted"));
        }

        /// <summary>
        /// Returns true when the loaded test's document carries a deleted system tag, the opposite
        /// sense of the header overload.
        /// </summary>
        protected virtual bool ValidateTestCritera(ITest test)
        {
            return test.TestDoc.SystemTags.Contains("deleted") || test.TestDoc.SystemTags.Contains("[SYS]deleted");
        }

        /// <summary>
        /// Builds a fresh ascending ordering of testHeaders for one of eight column names; for any
        /// other name it returns the testDocuments argument as given.
        /// </summary>
        private static IOrderedEnumerable<TestHeader> GetRecordsInAscendingOrder(IOrderedEnumerable<TestHeader> testDocuments, string columnName, IEnumerable<TestHeader> testHeaders)
        {
            switch (columnName)
            {
                case "Date":
                    testDocuments = testHeaders.OrderBy(header => header.Date);
                    break;
                case "Operator":
                    testDocuments = testHeaders.OrderBy(header => header.Operator);
                    break;
                case "AxisUnderTest":
                    testDocuments = testHeaders.OrderBy(header => header.AxisUnderTest);
                    break;
                case "MachineSerial":
                    testDocuments = testHeaders.OrderBy(header => header.MachineSerial);
                    break;
                case "MachineName":
                    testDocuments = testHeaders.OrderBy(header => header.MachineName);
                    break;
                case "Name":
                    testDocuments = testHeaders.OrderBy(header => header.Name);
                    break;
                case "NumberOfRuns":
                    testDocuments = testHeaders.OrderBy(header => header.NumberOfRuns);
                    break;
                case "NumberOfTargets":
                    testDocuments = testHeaders.OrderBy(header => header.NumberOfTargets);
                    break;
            }
            return testDocuments;
        }

        /// <summary>
        /// Descending counterpart of GetRecordsInAscendingOrder over the same eight column names;
        /// any other name returns testDocuments as given.
        /// </summary>
        private static IOrderedEnumerable<TestHeader> GetRecordsInDesendingOrder(IOrderedEnumerable<TestHeader> testDocuments, string columnName, IEnumerable<TestHeader> testHeaders)
        {
            switch (columnName)
            {
                case "Date":
                    testDocuments = testHeaders.OrderByDescending(header => header.Date);
                    break;
                case "Operator":
                    testDocuments = testHeaders.OrderByDescending(header => header.Operator);
                    break;
                case "AxisUnderTest":
                    testDocuments = testHeaders.OrderByDescending(header => header.AxisUnderTest);
                    break;
                case "MachineSerial":
                    testDocuments = testHeaders.OrderByDescending(header => header.MachineSerial);
                    break;
                case "MachineName":
                    testDocuments = testHeaders.OrderByDescending(header => header.MachineName);
                    break;
                case "Name":
                    testDocuments = testHeaders.OrderByDescending(header => header.Name);
                    break;
                case "NumberOfRuns":
                    testDocuments = testHeaders.OrderByDescending(header => header.NumberOfRuns);
                    break;
                case "NumberOfTargets":
                    testDocuments = testHeaders.OrderByDescending(header => header.NumberOfTargets);
                    break;
            }
            return testDocuments;
        }

        private void AddTagToTests()
        {
            // Without a selection, the user is asked to pick a test first.
            if (CanAddRemoveTag())
            {
                // Empty or whitespace-only text is ignored without a message.
                if (!string.IsNullOrEmpty(TagText) && !string.IsNullOrEmpty(TagText.Trim()))
                {
                    // The reserved names deleted, [SYS]deleted, TestMethod and Incomplete are
                    // refused in any casing, and the text box is cleared.
                    if (string.Compare(TagText, "[SYS]deleted", StringComparison.CurrentCultureIgnoreCase) == 0 || string.Compare(TagText, "deleted", StringComparison.CurrentCultureIgnoreCase) == 0 || string.Compare(TagText, "TestMethod", StringComparison.CurrentCultureIgnoreCase) == 0 ||  string.Compare(TagText, "Incomplete", StringComparison.CurrentCultureIgnoreCase) == 0)
                    {
                        m_modalDialogService.ShowMessage(m_stringService.GetString("Cannot_Add_System_Tags"), "System Tag" );
                        TagText = string.Empty;
                        return;
                    }

                    if (TaggingRepo != null)
                    {
                        BindTestToTagAndInsertTag();
                    }
                }
            }
            else
            {
                m_modalDialogService.ShowMessage(m_stringService.GetString("Please_Select_A_Test_To_Associate_Tag"), m_stringService.GetString("UI_Settings_Error") );
            }
        }

        /// <summary>
        /// Tags each selected test through the tagging repository, then adds the tag to the common
        /// list and reloads the headers and the tag list.
        /// </summary>
        private void BindTestToTagAndInsertTag()
        {
            var list = GetGuidsForSelectedTests();
            var inserted = false;

            foreach (Guid guid in list)
            {
                // If the tag is already assigned then tell the user instead of adding it
                if (this.GetAlltagNamesFromSelectedTests().Contains(this.TagText, StringComparer.CurrentCultureIgnoreCase))
                {
                    // The check is against AllTags, the tags common to every selected test, and it
                    // sits inside the loop, so a duplicate shows the message once per selected
                    // test.
                    m_modalDialogService.ShowMessage(m_stringService.GetString("Tag_Already_Set"), "Duplicate Tag");
                }
                else
                {
                    // Tags are stored in lower case. inserted keeps only the result of the last
                    // AddTag call, so the follow-up below depends on the last test in the
                    // selection.
                    inserted = TaggingRepo.AddTag(guid, TagText.ToLower());
                }
            }

            if (inserted)
            {
                // The new entry keeps the text as typed, not lowercased.
                var data = new TagData(TagText);
                data.RemoveCommand = new DelegateCommand<object>(RemoveTagFromTest);
                AllTags.Add(data);
                TagText = string.Empty;

                // Only refresh the test headers if searched
                if (this.SearchedState)
                    RefreshCommandHandler();
                else
                    LoadAllTests();

                // The tag list is reloaded in both cases so the new tag appears in the tag filter.
                LoadAllTags();
            }
        }

        /// <summary>
        /// Ceiling division of m_itemcount by m_itemPerPage: 60 headers at 25 per page give 2, plus
        /// 1 for the remainder, so 3; 50 give exactly 2; 0 give 0. With a page size of zero or
        /// less, TotalPage is left unchanged.
        /// </summary>
        private void CalculateTotalPages()
        {
            if (m_itemPerPage > 0)
            {
                TotalPage = m_itemcount / m_itemPerPage;

                if ((m_itemcount % m_itemPerPage) != 0)
                {
                    TotalPage += 1;
                }
            }
        }

        private bool CanAddRemoveTag()
        {
            return SelectedTests != null && (SelectedTests.Count >= 1);
        }

        /// <summary>
        /// First and Previous are enabled for pages 2 to TotalPage, Next and Last for pages 1 to
        /// TotalPage - 1. With 3 pages, page 1 allows only Next and Last and page 3 only First and
        /// Previous; a single page disables all four.
        /// </summary>
        private bool CanApplyFirstCommand()
        {
            if (m_pageNumber <= 1 || m_pageNumber > TotalPage)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Same range as Next: pages 1 to TotalPage - 1.
        /// </summary>
        private bool CanApplyLastCommand()
        {
            if (m_pageNumber < 1 || m_pageNumber >= TotalPage)
            {
                return false;
            }
            return true;
        }

        private bool CanApplyNextCommand()
        {
            if (m_pageNumber >= TotalPage || m_pageNumber < 1)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Same range as First: pages 2 to TotalPage.
        /// </summary>
        private bool CanApplyPreviousCommand()
        {
            if (m_pageNumber <= 1 || m_pageNumber > TotalPage)
            {
                return false;
            }
            return true;
        }

        private bool CanCancel()
        {
            return !IsLoading;
        }

        private void CancelCommandHandler()
        {
            // CancelEvent starts with an empty handler, so the branch below runs and the provider
            // subscription is dropped along with the event.
            RequestViewClose = true;
            if (CancelEvent != null)
            {
                CancelEvent(this, new EventArgs());
                m_testRepoProvider.CurrentChanged -= TestRepoProvider_CurrentChanged;
            }
        }
        private bool CanDelete()
        {
            // Deletion needs a selection and a repository implementing ISupportDeletion<Guid>;
            // HandleDelete checks both again.
            return SelectedTests != null && SelectedTests.Count > 0 && TestRepository is ISupportDeletion<Guid>;
        }

        /// <summary>
        /// Enter on the page box works for 1 to TotalPage inclusive; with TotalPage 0 it never
        /// does.
        /// </summary>
        private bool CanGoOtherPage()
        {
            if (m_pageNumber > TotalPage || m_pageNumber <= 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// This check has a side effect: a non-empty filter sets m_previousQuickSearch, which keeps
        /// Enter enabled after the box is emptied so the search can be run again without the
        /// filter. SearchHandlerOnEnterCommand and the places that empty the quick filter reset the
        /// flag.
        /// </summary>
        private bool CanSearchOnEnter()
        {
            if (!string.IsNullOrEmpty(QuickSearchFilter))
            {
                m_previousQuickSearch = true;
                return true;
            }
            if (m_previousQuickSearch)
            {
                return true;
            }
            return false;
        }
        private void ClearSearchHandler()
        {
            // Resets paging and the advanced fields; the list is reloaded only if a search had
            // been applied.
            m_index = 0;
            CurrentPageIndex = 0;
            PageNumber = "1";
            this.ClearSearchFields();
            this.SearchCriteria = "";
            if (SearchedState)
            {
                SearchedState = false;
                LoadAllTests();
                LoadAllTags();
            }
        }

        private void ClearTags()
        {
            // With SelectedTag null, SearchHandler runs the current criteria again without a tag
            // filter.
            SelectedTag = null;
            this.SearchHandler();
        }

        private SearchQuery CreateSearchQuery()
        {
            DateTime? startTime = null;
            DateTime? endTime = null;
            SearchQuery query = default(SearchQuery);

            if (!string.IsNullOrEmpty(SelectedStartDate))
            {
                // Dates are parsed in the current culture, and DateTime.Parse throws on text it
                // cannot read.
                startTime = DateTime.Parse(SelectedStartDate, CultureInfo.CurrentCulture);
            }

            if (!string.IsNullOrEmpty(SelectedEndDate))
            {
                endTime = DateTime.Parse(SelectedEndDate, CultureInfo.CurrentCulture);
            }

            // With a quick filter present, the default SearchQuery is returned, since the shown
            // callers then use QuickSearch instead.
            if (string.IsNullOrEmpty(QuickSearchFilter))
            {
                query = this.SearchQueryForAdvancedSearch(startTime, endTime);
            }
            return query;
        }

        /// <summary>
        /// Shows the operation summary after an export to files or to a database; closing it only
        /// ends the progress state, with no reload.
        /// </summary>
        private void DbEmportCommand_ExportCommandExecuted(object sender, FileOperationEventArgs e)
        {
            if (e.FileOperationResult != null)
            {
                IView resultView = m_container.Resolve<IView>("FileOperationSummary");
                e.FileOperationResult.CloseViewCommand += FileOperationResult_CloseViewCommand1;
                resultView.DataContext = e.FileOperationResult;
                m_modalDialogService.ShowDialog(resultView, true);
            }
        }

        /// <summary>
        /// Announces an export in progress and raises BusyEvent.
        /// </summary>
        private void DbEmportCommand_ExportCommandStarted(object sender, EventArgs e)
        {
            var argument = new ProgressViewModel { RequestViewClose = false, Status = m_stringService.GetString("ExportingTests") };
            if (ProgressChangedEvent != null) ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
            BusyEvent(this, new EventArgs());
        }

        /// <summary>
        /// Announces extraction for the database export and raises BusyEvent.
        /// </summary>
        private void DbExtractTestCommand_ExportCommandStarted(object sender, EventArgs e)
        {
            var argument = new ProgressViewModel { RequestViewClose = false, Status = m_stringService.GetString("Extracting Tests") };
            if (ProgressChangedEvent != null) ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
            BusyEvent(this, new EventArgs());
        }

        /// <summary>
        /// After an import, closing the summary clears the tag filter and reloads through
        /// FileOperationResult_CloseViewCommand; progress is reported as Loaded once the dialog
        /// call returns.
        /// </summary>
        private void DbImportCommand_ImportCommandExecuted(object sender, FileOperationEventArgs e)
        {
            IsLoading = false;

            if (e.FileOperationResult != null)
            {
                e.FileOperationResult.CloseViewCommand += FileOperationResult_CloseViewCommand;
                IView resultView = m_container.Resolve<IView>("FileOperationSummary");
                resultView.DataContext = e.FileOperationResult;
                m_modalDialogService.ShowDialog(resultView, true);
            }
            var argument = new ProgressViewModel { RequestViewClose = true, Status = "Loaded" };
            if (ProgressChangedEvent != null) ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
        }

        private void DbLoadTestCommand_ImportCommandStarted(object sender, EventArgs e)
        {
            var argument = new ProgressViewModel { RequestViewClose = false, Status = m_stringService.GetString("LoadingTests") };
            if (ProgressChangedEvent != null) ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
            BusyEvent(this, new EventArgs());
        }

        private void DisableAdvancedSearch()
        {
            // Runs only when a quick filter has been typed. It clears the advanced fields, the
            // search state and the tag selection so the quick search is not combined with them.
            if (!string.IsNullOrEmpty(m_quickSearchFilter))
            {
                ClearSearchFields();
                SearchedState = false;
                SearchCriteria = string.Empty;
                if (m_tags != null)
                {
                    m_tags.MoveCurrentToPosition(-1);
                }
            }
        }

        private void FileOperationResult_CloseViewCommand(object sender, EventArgs e)
        {
            // Tags must be non-null here. Moving to -1 clears the tag filter before the reload, so
            // the imported tests are listed.
            Tags.MoveCurrentToPosition(-1);
            RefreshCommandHandler();
        }      

        /// <summary>
        /// Ends the export progress state and asks the progress view to close.
        /// </summary>
        private void FileOperationResult_CloseViewCommand1(object sender, EventArgs e)
        {
            IsLoading = false;
            var argument = new ProgressViewModel { RequestViewClose = true, Status = "" };
            if (ProgressChangedEvent != null) ProgressChangedEvent(this, new ProgressChangedEventArgs(argument));
        }

        /// <summary>
        /// Returns the names currently in AllTags, which hold the tags common to every selected
        /// test.
        /// </summary>
        private List<string> GetAlltagNamesFromSelectedTests()
        {
            var list = new List<string>();

            for (var i = 0; i < AllTags.Count; i++)
            {
                list.Add(AllTags.ElementAt(i).Name);
            }

            return list;
        }

        private List<ChannelSelector> GetChannelSelectorList(IEnumerable<Model.Library.ChannelInfo> channelList)
        {
            var list = new List<ChannelSelector>();
            
            foreach (var item in channelList)
            {
                list.Add(new ChannelSelector{ Name = item.Name, 
                                                IsSelected = false, DisplayName = item.DisplayName});
                
            }
            return list;
        }

        /// <summary>
        /// Shows the page at CurrentPageIndex by building a new CollectionViewSource over
        /// m_testDocuments. ViewFilter runs while the view is built and numbers items from m_index,
        /// so the counter is reset first.
        /// </summary>
        private void GetFilteredTests()
        {
            m_index = 0;
            ViewList = new CollectionViewSource();
            ViewList.Source = m_testDocuments;
            ViewList.Filter += ViewFilter;
            Tests = ViewList.View;
            if (CurrentTest != null)
            {
                CurrentTest = null;
            }
            // Assigning SelectedTests runs HandleSelectionChanged, which rebuilds AllTags, so
            // AllTags is set by the time it is cleared below.
            SelectedTests = new ObservableCollection<TestHeader>();
            Tests.MoveCurrentTo(null);
            SelectedTestId = Guid.Empty;
            AllTags.Clear();
            ((INotifyCollectionChanged)Tests.SortDescriptions).CollectionChanged += OnSortOrderChanged;
            // The pager visibility, page box and every command's CanExecute are refreshed against
            // the new page.
            OnPropertyChanged(() => TestExists);
            OnPropertyChanged(() => PageNumber);
            FirstCommand.RaiseCanExecuteChanged();
            PreviousCommand.RaiseCanExecuteChanged();
            NextCommand.RaiseCanExecuteChanged();
            LastCommand.RaiseCanExecuteChanged();
            m_deleteCommand.RaiseCanExecuteChanged();
            m_loadCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Returns the ids of the selected headers, or an empty list when no view exists yet; each
        /// selected entry must be a TestHeader.
        /// </summary>
        private List<Guid> GetGuidsForSelectedTests()
        {
            var list = new List<Guid>();

            if (Tests != null)
            {
                list.AddRange(from TestHeader header in m_selectedTests select header.Id);
            }

            return list;
        }

        private void GetTestsAfterPaging(IEnumerable<Infrastructure.DataAccess.TestHeader> testDocuments)
        {
            // Stores the full list for later page moves and builds the first view over it;
            // PopulateTestList then takes the view from ViewList.
            m_testDocuments = testDocuments;
            ViewList = new CollectionViewSource();
            ViewList.Source = testDocuments;
            ViewList.Filter += ViewFilter;
            // A new result always starts at the first page window.
            CurrentPageIndex = 0;    
            CalculateTotalPages();
        }

        /// <summary>
        /// Runs the deletions on a BackgroundWorker after confirmation. The worker enumerates
        /// a copy of SelectedTests taken when it starts.
        /// </summary>
        private void HandleDelete()
        {
            if (!(TestRepository is ISupportDeletion<Guid>))
            {
                return;
            }

            if (SelectedTests == null || SelectedTests.Count == 0)
            {
                return;
            }

            string message = m_stringService.GetString("DeleteConfirmationSingle");

            // The count is passed as the format argument of the multiple-deletion text.
            if (SelectedTests.Count > 1)
            {
                message = string.Format(m_stringService.GetString("DeleteConfirmationMultiple"), SelectedTests.Count);
            }

            MessageBoxResult result = m_modalDialogService.ShowMessage(message, m_stringService.GetString("ConfirmDeletion"));

            // Either OK or Yes confirms the deletion.
            if (result == MessageBoxResult.OK || result == MessageBoxResult.Yes)
            {
                m_busyWindowIndicator.ShowBusy(m_stringService.GetStringForCulture("LoadingTests", CultureInfo.CurrentCulture));
                IsLoading = true;
                // BackgroundWorker runs DoWork off the UI thread and raises RunWorkerCompleted
                // through the synchronization context of the thread that started it, here the UI
                // thread.
                var bgWorker = new BackgroundWorker();
                bgWorker.DoWork += BgWorker_DoWork;
                bgWorker.RunWorkerCompleted += BgWorker_RunWorkerCompleted;
                bgWorker.RunWorkerAsync(SelectedTests.Cast<TestHeader>().ToList());
            }
        }
        /// <summary>
        /// Deletes each header by id through the repository's deletion interface; it runs on a
        /// worker thread and touches no view state.
        /// </summary>
        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            var repo = TestRepository as ISupportDeletion<Guid>;
            foreach (TestHeader header in (IEnumerable)e.Argument)
            {
                repo.Delete(header.Id);
            }
        }
        /// <summary>
        /// Clears the tag selection, reloads through RefreshCommandHandler, recomputes the common
        /// tags and reloads the tag list while a search is active. The finally block closes the
        /// busy indicator even if one of these steps throws.
        /// </summary>
        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                m_tags.MoveCurrentTo(null);
                this.RefreshCommandHandler();
                this.GetCommonTagsForSelectedTests();
                // If there is a current search on tags
                // then update the list of tags.
                if (!string.IsNullOrEmpty(SearchCriteria) || !string.IsNullOrEmpty(QuickSearchFilter))
                {
                    this.LoadAllTags();
                }
            }
            finally
            {
                m_busyWindowIndicator.Close();
                IsLoading = false;
            }       
        }


        /// <summary>
        /// Loads the tags to be used as a shared vocabulary
        /// </summary>
        private async void LoadAllTags()
        {
            // Tags stay unavailable until the fetch completes.
            AreTagsAvailable = false;

            if (this.TagNames == null)
            {
                this.TagNames = new ObservableCollection<string>();
            }

            // TagNames is cleared and refilled in place, so bindings to the existing collection
            // see the change.
            this.TagNames.Clear();

            if (this.TaggingRepo != null)
            {
                var task = this.TaggingRepo.GetAllTagsAsync();

                // We are in an async context, so we can await
                await task;

                IEnumerable<string> tags = task.Result;

                foreach (string tag in tags)
                {
                    this.TagNames.Add(tag);
                }

                // tags is enumerated twice: once into TagNames and once into this list.
                var tagList = tags.ToList();

                // An "Any" entry is placed first only when tags exist; Tags_CurrentChanged treats
                // position 0 as clearing the tag filter.
                if (tagList.Any())
                {
                    // Insert the any keyword
                    tagList.Insert(0, "Any");
                }

                if (m_tags != null)
                {
                    // The handler moves from the old view to the new one, so the old view stops
                    // triggering searches.
                    this.m_tags.CurrentChanged -= Tags_CurrentChanged;
                }

                // A new ListCollectionView starts on its first item, so the move to -1 below
                // raises CurrentChanged; the handler then finds no current item and runs no
                // search.
                m_tags = new ListCollectionView(tagList);
                this.m_tags.CurrentChanged += Tags_CurrentChanged;

                // Clear any current selection
                m_tags.MoveCurrentToPosition(-1);


                // m_tags already holds the new view; this assignment stores it again and raises
                // the Tags notification.
                this.Tags = m_tags;
                this.TagsVisibility = Visibility.Visible;
                this.AreTagsAvailable = true;
            }
            else
            {
                // Without tagging support, both fields are set directly with no notifications,
                // TagsVisibility stays as it was and AreTagsAvailable stays false.
                this.m_tagNames = new ObservableCollection<string>();
                this.m_tags = new ListCollectionView(new List<string>());
            }
        }

        /// <summary>
        /// Loads all the tests asynchronously.
        /// </summary>
        private async void LoadAllTests()
        {
            try
            {
                m_busyWindowIndicator.ShowBusy(m_stringService.GetString("LoadingTests"));
                // The task starts before IsLoading is set; a null result still ends the loading
                // state through the finally block.
                var task = TestRepository.GetAllHeadersAsync();
                IsLoading = true;
                // We are in an async context, so we can await
                await task;
                var testHeaders = task.Result;
                if (testHeaders == null) return;
                // Newest first, as in SearchHandler.
                var testDocuments = testHeaders.OrderByDescending(header => header.Date);
                PopulateTestList(testDocuments);
                OnPropertyChanged("TestExists");
                UpdateSearchState();

            }
            finally
            {
                IsLoading = false;
                m_busyWindowIndicator.Close();
            }
        }

        /// <summary>
        /// Loads a test's results async.
        /// </summary>
        /// <exception cref="System.InvalidOperationException"></exception>
        private async void LoadTest()
        {
            // The busy text differs between adding channels to the compare view and opening a
            // single test.
            if (HasChannelBrowser)
            {
                StatusMessage = string.Format(m_stringService.GetString("AddingChannels"), SelectedTestName);
            }
            else
            {
                StatusMessage = string.Format(m_stringService.GetString("LoadingATest"), SelectedTestName);
            }

            // Saves the browser mode, because the catch block may switch it on briefly to choose
            // the error text; the catch and finally blocks restore it.
            bool channelBrowser = m_channelBrowser;
            try
            {
                m_busyWindowIndicator.ShowBusy(StatusMessage);
                IsLoading = true;
                // Loads by SelectedTestId, which HandleSelectionChanged keeps in step with
                // CurrentTest.
                var task = TestRepository.GetTestAsync(SelectedTestId);

                // We are in an async context, so we can await
                await task;

                m_loadedTest = task.Result;

                if (m_channelBrowser)
                {
                    List<LoadTestEventArgs> list = new List<LoadTestEventArgs>();
                    // One LoadTestEventArgs per checked channel, all sharing the loaded test;
                    // unchecked channels are skipped.
                    foreach (object item in Channels) 
                    {
                        ChannelSelector channel = item as ChannelSelector;
                        if (channel != null && channel.IsSelected)
                        {
                            LoadTestEventArgs eventArg = new LoadTestEventArgs(m_loadedTest, channel.Name);
                            list.Add(eventArg);
                        }
                    }
                    
                    AddInCompareViewEvent(this,new LoadInCompareViewEventArgs(list));
                    
                }
                else
                {
                    LoadTestEvent(this, new LoadTestEventArgs(m_loadedTest));
                }
       
                // The finally block still runs after this return, closing the busy indicator and
                // resetting PageNumber.
                return;
            }
            catch (Exception ex)
            {
                m_busyWindowIndicator.Close();
                IsLoading = false;

                string errorMessage = string.Empty;

                // For the battersby and angst filter tags the mode is forced to channel browser,
                // so the raw exception message is reported instead of the generic file-loading
                // text.
                if (m_systemFilterTag == "battersby" || m_systemFilterTag == "angst")
                {
                    m_channelBrowser = true;
                }

                // Handle the case of loading an "Incomplete" test
                if (SelectedTests.Count == 1)
                {
                    // A single selected header carrying the Incomplete system tag rethrows the
                    // original message as an InvalidOperationException.
                    var testHeader = SelectedTests[0] as TestHeader;
                    if (testHeader!=null)
                        if (!string.IsNullOrEmpty(testHeader.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
                        {
                            throw new InvalidOperationException(ex.Message);
                        }
                }

                // If a 'Failed to load' problem occurs then we need to throw an error and prompt on what caused it.
                if (!m_channelBrowser)
                {
                    errorMessage = m_stringService.GetString("ErrorFileLoading");
                }
                else
                {
                    errorMessage = ex.Message;
                }

                if (m_systemFilterTag == "battersby" || m_systemFilterTag == "angst")
                {
                    m_channelBrowser = channelBrowser;
                }

                // This is thrown from an async void method, so it goes to the captured
                // synchronization context rather than back to whatever executed the command.
                throw new InvalidOperationException(errorMessage);

            }
            
            finally
            {
                if (m_systemFilterTag == "battersby" || m_systemFilterTag == "angst")
                {
                    m_channelBrowser = channelBrowser;
                }

                m_busyWindowIndicator.Close();
                IsLoading = false;
                // The page box is set back to the current page after every load attempt.
                PageNumber = CurrentPage.ToString(CultureInfo.InvariantCulture);
            }
        }

        /// <summary>
        /// Builds the location suffix for the status line: "[ address - short name ]" when the
        /// current configuration has a network address, otherwise the localized local-machine text
        /// in brackets.
        /// </summary>
        private string NetworkConfigStatus()
        {
            string status = string.Empty;

            if (m_databaseConfigurationService.Current != null)
            {
                status = m_databaseConfigurationService.Current.NetworkAddress;
            }
            if (!string.IsNullOrEmpty(status))
            {
                return "[ " + status + " - " + m_databaseConfigurationService.Current.ShortName + " ]";
            }

            return ("[ " + m_stringService.GetString("MyPc") + " ]");
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // Reacts only to keys containing "RecordsChange", and only when the size really
            // differs. PageNumber goes to 1 before the new size is stored, and
            // RefreshCommandHandler rebuilds the pages: 60 headers switching from 25 to 50 per
            // page go from 3 pages to 2.
            if (obj.SettingsKey.Contains("RecordsChange"))
            {
                if (m_itemPerPage != SettingsManager.Instance.RecordsPerPage)
                {
                    this.PageNumber = "1";
                    m_itemPerPage = SettingsManager.Instance.RecordsPerPage;
                    this.RefreshCommandHandler();
                }
            }
        }

        /// <summary>
        /// Called when [sort order changed].
        /// SerchColumn, GoToPageNumber, QuickSearchCriteria, SelectedCell And EditCell Binding Properties Should Be Defaulted
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Collections.Specialized.NotifyCollectionChangedEventArgs"/> instance containing the event data.</param>
        private async void OnSortOrderChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            try
            {
                // Store last Column name in a global variable - m_columnName
                SortDescriptionCollection sortCollection = sender as SortDescriptionCollection;
                // With no sort description there is nothing to reorder.
                if (sortCollection.Count == 0)
                {
                    return;
                }
                IOrderedEnumerable<TestHeader> testDocuments = null;
                var columnName = sortCollection[0].PropertyName;
                // A new column restarts at Descending, which SortTestDocuments flips to Ascending,
                // so the first sort on a column is ascending and later sorts on it alternate.
                if (m_columnName != columnName)
                {
                    m_columnName = columnName;
                    m_sortingOrder = ListSortDirection.Descending;
                }

                var listSortDirection = sortCollection[0].Direction;
                m_busyWindowIndicator.ShowBusy(m_stringService.GetString("LoadingTests"));
                Task<IEnumerable<TestHeader>> task;
                // Uses the same query path as SearchHandler, so the sort covers every matching
                // header and not only the shown page.
                if (!string.IsNullOrEmpty(QuickSearchFilter))
                    task = TestRepository.QuickSearch(QuickSearchFilter);
                else
                {
                    SearchQuery query = CreateSearchQuery();
                    task = m_testRepoProvider.Current.SearchAsync(query);
                }
                IsLoading = true;
                // We are in an async context, so we can await
                await task;
                var testHeaders = task.Result;

                if (testHeaders == null)
                {
                    return;
                }

                // Orders the full result by the sorted column in the direction just flipped.
                testDocuments = SortTestDocuments(testDocuments, columnName, testHeaders);
                m_index = 0;
                CurrentPageIndex = 0;
                // A sort always returns to page 1.
                PageNumber = "1";
                PopulateTestList(testDocuments);
                SearchCriteria = GetSearchCriteriaString();

                // SearchedState follows whether any search criteria text is present after the
                // sort.
                if (!string.IsNullOrEmpty(SearchCriteria))
                {
                    SearchedState = true;
                }
                else
                {
                    SearchedState = false;
                }
                OnPropertyChanged("TestExists");
                UpdateSearchState();
            }
            finally
            {
                IsLoading = false;
                m_busyWindowIndicator.Close();
            }
        }

        /// <summary>
        /// Opens a StressCal test file directly within StressCal
        /// </summary>
        private void OpenTestFile()
        {
            // Use the open file dialog service to determine
            // which file to open
            var testFilePath = m_openFileDlgService.ShowOpenFileDialog(SettingsManager.Instance.LastOpenedFilesLocation, m_stringService.GetString("OpenTitle"));

            // There is a usable file name to use
            // so raise an event to cause the file to be loaded
            if (!string.IsNullOrEmpty(testFilePath))
            {
                OpenTestFileEvent(this, new OpenTestFileEventArgs(testFilePath));
            }
        }

        /// <summary>
        /// Removes the tags from each of the selected test headers
        /// </summary>
        private void RemoveTagFromTest(object parameter)
        {

            // The command parameter carries the tag name; a parameter that is not a string becomes
            // null.
            string tagValue = parameter as string;

            if (TaggingRepo != null)
            {
                var list = GetGuidsForSelectedTests();
                bool removed = false;

                foreach (Guid guid in list)
                {
                    //only remove tags on test that requires it
                    if (this.GetAlltagNamesFromSelectedTests().Contains(tagValue, StringComparer.CurrentCultureIgnoreCase))
                    {
                        // Removal happens only when the tag is among AllTags, the tags common to
                        // the selection. It is done in lower case, and removed keeps only the
                        // result of the last call.
                        removed = TaggingRepo.RemoveTag(guid, tagValue.ToLower());
                    }
                }

                if (removed)
                {
                    // The AllTags entry is matched after trimming and lower-casing both sides, so
                    // "Axis " and "axis" match.
                    var tag = AllTags.Where(t => t.Name.Trim().ToLower() == tagValue.Trim().ToLower()).FirstOrDefault();
                    if (tag != null)
                    {
                        UpdateTestsTagsForTagDeleted(tag);
                    }
                }

            }
        }

        private void SearchHandlerOnEnterCommand()
        {
            // A typed quick filter first drops the advanced criteria and the tag selection. With
            // an empty box the search falls back to the advanced query, and the flag set by
            // CanSearchOnEnter is cleared, which disables Enter until text is typed again.
            this.DisableAdvancedSearch();
            this.SearchHandler();
            this.OnPropertyChanged(() => QuickSearchTextExist);
            if (string.IsNullOrEmpty(m_quickSearchFilter))
            {
                m_previousQuickSearch = false;
            }
            SearchTextOnEnterCommand.RaiseCanExecuteChanged();
        }

        private SearchQuery SearchQueryForAdvancedSearch(DateTime? startTime, DateTime? endTime)
        {
            // Copies the advanced search fields into a SearchQuery; the localized "Any" choice for
            // target type, trigger mode and measurement mode becomes null.
            SearchQuery searchquery = default(SearchQuery);
            searchquery.StartDateRange = startTime;
            searchquery.EndDateRange = endTime;
            searchquery.Operator = SelectedOperator;
            searchquery.Title = SelectedTitle;
            searchquery.MachineSerial = SelectedMachineSerial;
            searchquery.MachineName = SelectedMachineName;
            searchquery.EquipmentKind = SelectedEquipmentKind;
            searchquery.AxisUnderTest = SelectedAxis;
            searchquery.IsBidirectional = Bidirectional;
            searchquery.TargetSequence = SelectedTargetType == m_stringService.GetStringForCulture("UI_Any", CultureInfo.CurrentCulture) ? null : SelectedTargetType;
            searchquery.TriggerMode = SelectedTriggerMode == m_stringService.GetStringForCulture("UI_Any", CultureInfo.CurrentCulture) ? null : SelectedTriggerMode;
            searchquery.MeasurementMode = SelectedMeasurementMode == m_stringService.GetStringForCulture("UI_Any", CultureInfo.CurrentCulture) ? (MeasurementModes?)null : SelectedMeasurementModeValue;
            searchquery.Tag = SelectedTag;
            return searchquery;
        }        

        private void SetChannelsForSelectedTest()
        {
            var channelsList = new List<ChannelSelector>();
            int channelCount = this.CurrentTest.Channels.Count();
            // Name takes the decoded name when the raw channel appears in the decoded map and is
            // otherwise left unset; DisplayName is the settings' ISO decoding of the raw name.
            IDictionary<string, string> channelDictionary = ChannelLibrary.DecodeChannelNames(this.CurrentTest.Channels);
            foreach (var channel in this.CurrentTest.Channels)
            {
                ChannelSelector selector = new ChannelSelector();
                if (channelDictionary.ContainsKey(channel))
                {
                    selector.Name = channelDictionary[channel];
                }

                
                selector.DisplayName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel);

                // AutoSelectSingleChannel selects every channel. Otherwise, when compare-view
                // state exists, a test with one channel gets it selected and a test with several
                // copies each state by display name. Without that state, IsSelected keeps the
                // selector's default.
                if (AutoSelectSingleChannel)
                {
                    selector.IsSelected = true;
                }
                else if (ChannelsInCompareView != null)
                {
                    if (channelCount == 1)
                    {
                        selector.IsSelected = true;
                    }
                    else if(ChannelsInCompareView.ContainsKey(selector.DisplayName))
                    {
                        selector.IsSelected = ChannelsInCompareView[selector.DisplayName];
                    }

                }

                channelsList.Add(selector);

            }

            // A fresh view per selection, so checks from a previous test do not carry over.
            Channels = new ListCollectionView(channelsList);
            
        }

        private void SetExportImportTestCommands(IOpenFileDialogService openFileDlgService, ISaveFileDialogService saveFileDlgService, IModalDialogService modalDlgService)
        {
            // Each command receives the repository that is current when the constructor runs, and
            // both export commands report completion through the same handler.
            var exportCommand = new ExportTestsToFilesCommand(this, TestRepository, saveFileDlgService, modalDlgService, m_stringService);
            exportCommand.ExportCommandStarted += DbEmportCommand_ExportCommandStarted;
            exportCommand.ExportCommandExecuted += DbEmportCommand_ExportCommandExecuted;
            ExportToFilesCommand = exportCommand;

            var exportToDatabaseCommand = new ExportTestsToDatabaseCommand(this, TestRepository, saveFileDlgService, modalDlgService, m_stringService);
            exportToDatabaseCommand.ExtractTestCommandStarted += DbExtractTestCommand_ExportCommandStarted;
            exportToDatabaseCommand.ExtractTestCommandExecuted += DbEmportCommand_ExportCommandExecuted;
            ExportToDatabaseCommand = exportToDatabaseCommand;

            var importCommand = new ImportTestsFromDatabaseCommand(this, TestRepository, openFileDlgService, modalDlgService, m_stringService);
            importCommand.ImportCommandExecuted += DbImportCommand_ImportCommandExecuted;
            importCommand.ImportCommandStarted += DbLoadTestCommand_ImportCommandStarted;
            ImportFromDatabaseCommand = importCommand;
        }

        private void ShowFirstPage()
        {
            // Page moves set both numbers, writing m_pageNumber directly, then rebuild the view
            // through GetFilteredTests.
            CurrentPageIndex = 0;
            m_pageNumber = 1;
            GetFilteredTests();
        }

        private void ShowLastPage()
        {
            // With TotalPage 3 this gives index 2 and page 3.
            CurrentPageIndex=TotalPage - 1;
            m_pageNumber = TotalPage;
            GetFilteredTests();
        }

        private void ShowNextPage()
        {
            // From page 3 this gives m_pageNumber 4 and CurrentPageIndex 3.
            m_pageNumber++;
            CurrentPageIndex=m_pageNumber - 1;
            GetFilteredTests();
        }

        private void ShowPreviousPage()
        {
            // From page 3 this gives m_pageNumber 2 and CurrentPageIndex 1.
            m_pageNumber--;
            CurrentPageIndex = m_pageNumber - 1;
            GetFilteredTests();
        }

        private IOrderedEnumerable<TestHeader> SortTestDocuments(IOrderedEnumerable<TestHeader> testDocuments, string columnName, IEnumerable<TestHeader> testHeaders)
        {
            // Flips m_sortingOrder on every call before ordering, so repeated sorts on one column
            // alternate Ascending, Descending, Ascending.
            if (m_sortingOrder == ListSortDirection.Descending)
            {
                m_sortingOrder = ListSortDirection.Ascending;
            }
            else
            {
                m_sortingOrder = ListSortDirection.Descending;
            }
            if (m_sortingOrder == ListSortDirection.Ascending)
            {
                testDocuments = GetRecordsInAscendingOrder(testDocuments, columnName, testHeaders);
            }
            else
            {
                testDocuments = GetRecordsInDesendingOrder(testDocuments, columnName, testHeaders);
            }
            return testDocuments;
        }

        /// <summary>
        /// Handles the CurrentChanged event of the Tags control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void Tags_CurrentChanged(object sender, EventArgs e)
        {
            // Any position on the list, including "Any" at 0, empties the quick filter so a tag
            // search and a quick search are not combined.
            if (m_tags.CurrentPosition >= 0)
            {
                // Clear the quick search entries on a new tag search;
                this.QuickSearchFilter = string.Empty;
                this.m_previousQuickSearch = false;
                this.OnPropertyChanged("QuickSearchFilter");
                SearchTextOnEnterCommand.RaiseCanExecuteChanged();
            }

            // Position 0 is the "Any" entry: the tag filter is cleared and the search run again,
            // unless a load is in progress.
            if(m_tags.CurrentPosition == 0)
            {
                // this is either a clear or no selection
                SelectedTag = "";

                if (!IsLoading)
                {
                    ClearTags();
                }
            }
            else
            {
                // Other positions take the tag text; at -1 CurrentItem is null, so SelectedTag
                // becomes null and no search runs.
                SelectedTag = m_tags.CurrentItem as string;

                if (!string.IsNullOrEmpty(SelectedTag))
                {
                    this.SearchHandler();
                    if (CurrentTest != null)
                    {
                        CurrentTest = null;
                    }
                    // A new tag search starts with nothing selected.
                    SelectedTests = new ObservableCollection<TestHeader>();
                }
            }

            // Refresh the list of common tags for the updated search
            // and tag selections
            GetCommonTagsForSelectedTests();
        }

        private void TestRepoProvider_CurrentChanged(object sender, EventArgs e)
        {
            // Resets sorting, tag, advanced and quick search state for the new repository,
            // reloads, and announces the properties that depend on the repository. It relies on
            // m_tags having been created by LoadAllTags.
            SearchedState = false;
            m_columnName = string.Empty;
            m_tags.MoveCurrentTo(null);
            this.ClearSearchHandler();
            this.QuickSearchFilter = string.Empty;
            m_previousQuickSearch = false;
            OnPropertyChanged(() => QuickSearchFilter);
            SearchTextOnEnterCommand.RaiseCanExecuteChanged();
            this.RefreshCommandHandler();
            OnPropertyChanged(() => TestRepository);
            OnPropertyChanged(() => IsTaggingSupported);
            OnPropertyChanged(() => IsImportExportSupported);
        }

        private void UpdateStatus()
        {
            // While loading, the status shows the loading text. Otherwise it shows the current
            // page's range over the whole result plus the database location; with no view, the
            // message is left as it was.
            if (IsLoading)
            {
                StatusMessage = m_stringService.GetString("LoadingTests");
                return;
            }

            if (Tests != null)
            {
                // count covers the full result through SourceCollection, not just the shown page.
                int count = (from TestHeader header in Tests.SourceCollection select header).Count();

                if(count > 0)
                {
                    // Page 2 of 3 with 60 headers at 25 per page gives start 26 and end 50; page 3
                    // is the last page, so it gives 51 to 60.
                    int start = (Convert.ToInt32(PageNumber) - 1) * m_itemPerPage + 1;
                    int end = 0;
                    if (Convert.ToInt32(PageNumber) < TotalPage)
                    {
                        end = Convert.ToInt32(PageNumber) * m_itemPerPage;
                    }
                    else
                    {
                        end = count;
                    }

                    StatusMessage = string.Format(m_stringService.GetString("FetchedMessage_DataBase"), start, end, count) + "  " + NetworkConfigStatus();
                }
                else
                {
                    StatusMessage = m_stringService.GetString("EmptyMessage") + "  " + NetworkConfigStatus();
                }
            }   
        }

        private void UpdateTestsTagsForTagDeleted(TagData tagToRemove)
        {
            // After removal, the tag selection, view selection and selected id are cleared before
            // reloading.
            AllTags.Remove(tagToRemove);
            m_tags.MoveCurrentTo(null);
            Tests.MoveCurrentTo(null);
            if (CurrentTest != null)
            {
                CurrentTest = null;
            }
            SelectedTests = new ObservableCollection<TestHeader>();
            SelectedTestId = Guid.Empty;

            // In a searched state the search runs again; otherwise every header and the tag list
            // are reloaded.
            if (this.SearchedState)
            {
                this.RefreshCommandHandler();
                //We need to reload tags after delete from search as search conditions will change after delete
                if (!string.IsNullOrEmpty(SearchCriteria) || !string.IsNullOrEmpty(QuickSearchFilter))
                {
                    this.LoadAllTags();
                }
            }
            else
            {
                LoadTestHeaders();
            }

        }

        private void ValidatePageNumberError(int value)
        {
            // Throws InvalidInputException naming the range 1 to TotalPage when the page falls
            // outside it, but only while the pager is visible; with a single page any value
            // passes.
            if (value > TotalPage || value <= 0)
            {
                if (TestExists == Visibility.Visible)
                {
                    throw new InvalidInputException(string.Format(CultureInfo.InvariantCulture, m_stringService.GetString("AllowedPrecisionRangeMessage"), 1, TotalPage));
                }
            }
        }

        private void ViewFilter(object sender, FilterEventArgs e)
        {
            // Accepts an item when m_index lies in [m_itemPerPage × CurrentPageIndex,
            // m_itemPerPage × (CurrentPageIndex + 1)), then advances m_index, so it depends on one
            // call per item in source order. At 25 per page, index 1 keeps items 25 to 49.
            if (m_index >= (m_itemPerPage * (CurrentPageIndex)) &&
                               m_index < (m_itemPerPage * ((CurrentPageIndex + 1))))
            {
                e.Accepted = true;
            }
            else
            {
                e.Accepted = false;
            }
            m_index++;
        }
    }
}
