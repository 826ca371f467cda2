/*
 * Backs a test's detail panel: it shows the test's name and description, lets the user add and
 * remove tags on the test through the current repository, and exposes close and sort commands. The
 * constructor resolves services from the Unity container and takes the current repository from the
 * provider. It then loads the test's own tags into AllTags and every repository tag name into
 * TagNames. Each tag edit goes to the repository first and updates the two collections only if
 * that call succeeds. Each successful edit sets a flag that is passed to CloseRequest listeners
 * when the close command runs. The sort command exists only after SetValidModules has been called.
 */
namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Input;
    using Infrastructure;
    using Infrastructure.DataAccess;
    using Infrastructure.EventHandlers;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;
    using Model;
    using Model.Test;

    public class TestExplorerControlViewModel : INotifyPropertyChanged
    {
        private readonly IStringService m_stringService;
        private readonly IUnityContainer m_container;
        private DelegateCommand m_closeCommand;
        private bool m_isSortable;
        private string m_name;
        private string m_tagText;

        private DelegateCommand m_sortAnalysisCommand;
        private AnalysisTestDocument m_selectedTestDocument;
        private ITestRepository m_testRepo;
        private IEnumerable<ITestRepository> m_testRepositorySet;
        private IModalDialogService m_modalDialogService;

        private ObservableCollection<TagData> m_allTags;
        private ObservableCollection<string> m_tagNames;
        private DelegateCommand m_addTagCommand;
        private DelegateCommand<object> m_removeTagCommand;

        /// <summary>
        /// Starts false and is set to true by any successful add or remove; nothing in this class
        /// resets it.
        /// </summary>
        private bool requireRefresh;//To avoid refresh main window when there is no change to master tag set

        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerControlViewModel"/> class.
        /// </summary>
        /// <param name="test">Test object.</param>
        /// <param name="eventAggregator">Composite Event system</param>
        /// <param name="container">IUnityContainer.</param>
        public TestExplorerControlViewModel(AnalysisTestDocument test, IEventAggregator eventAggregator, IUnityContainer container)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(container, "container");

            m_stringService = container.Resolve<IStringService>();

            this.Description = new TestDescriptionViewModel(test.TestDoc, eventAggregator);
            this.Name = test.TestDoc.Name;
            m_closeCommand = new DelegateCommand(CloseHandler);
            m_container = container;

            m_selectedTestDocument = test;
            m_testRepositorySet = container.ResolveAll<ITestRepository>();

            var testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            // Tagging and import/export both depend on this repository; if the provider's Current
            // is null, every tag operation does nothing and both Is...Supported properties read
            // false.
            m_testRepo = testRepositoryProvider.Current;

            m_modalDialogService = this.m_container.Resolve<IModalDialogService>();

            AllTags = new ObservableCollection<TagData>();
            TagNames = new ObservableCollection<string>();
            m_addTagCommand = new DelegateCommand(AssociateTagToTest);
            m_removeTagCommand = new DelegateCommand<object>(RemoveTagFromTest);
            // AllTags and TagNames must exist before these calls, because both methods clear and
            // refill the existing collections rather than replacing them.
            GetExistingTagsForTest();
            RefreshTagNames();
        }

        /// <summary>
        /// The event handler for Close Request.
        /// </summary>
        public event EventHandler<RequireRefreshEventArgs> CloseRequest;

        /// <summary>
        /// Gets the Close command.
        /// </summary>
        public ICommand CloseCommand
        {
            get { return m_closeCommand; }
        }

        //TAGS
        public ICommand AddTagCommand
        {
            get { return m_addTagCommand; }
        }

        public ICommand RemoveTagCommand
        {
            get { return m_removeTagCommand; }
        }

        /// <summary>
        /// Assigning a new collection raises no change notification; this class itself only clears
        /// and refills the instance created in the constructor.
        /// </summary>
        public ObservableCollection<TagData> AllTags
        {
            get { return m_allTags; }
            set { m_allTags = value; }
        }

        public ObservableCollection<string> TagNames
        {
            get { return m_tagNames; }
            set { m_tagNames = value; }
        }

        /// <summary>
        /// Gets or sets the Description.
        /// </summary>
        public TestDescriptionViewModel Description { get; set; }

        /// <summary>
        /// Gets the SortAnalysisCommand.
        /// </summary>
        public ICommand SortAnalysisCommand
        {
            get { return m_sortAnalysisCommand; }
        }

        /// <summary>
        /// Holds the property changed event.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        /// <summary>
        /// Gets or sets the Name.
        /// </summary>
        public string Name 
        {
            get
            {
                return m_name;
            }

            set
            {
                m_name = value;
                // Names are capped at 50 characters, so a 60-character name keeps its first 50; a
                // null value throws here because Length is read.
                if (m_name.Length > 50)
                {
                    m_name = m_name.Substring(0, 50);
                }

                this.PropertyChanged(this, new PropertyChangedEventArgs("Name"));
            }
        }

        /// <summary>
        /// Gets a value indicating whether IsTaggingSupported.
        /// </summary>
        public bool IsTaggingSupported
        {
            // True only when the current repository implements the Guid-keyed tagging interface; a
            // null repository gives false instead of throwing.
            get { return m_testRepo != null ? (m_testRepo as ISupportTagging<Guid>) != null : false; }
        }

        public bool IsImportExportSupported
        {
            get { return m_testRepo != null ? (m_testRepo as ISupportImportExport<Guid>) != null : false; }
        }

        public string TagText
        {
            get { return m_tagText; }
            set
            {
                m_tagText = value;
                PropertyChanged(this, new PropertyChangedEventArgs("TagText"));
            }
        }

        /// <summary>
        /// Sets the given respository to index.
        /// </summary>
        /// <param name="validModules">Repositories.</param>
        public void SetValidModules(ICollection<ReviewCommand> validModules)
        {
            Guard.ArgumentNotNull(validModules, "validModules");
            // One module with sorting enabled is enough to make the view model sortable, so the
            // loop stops at the first match.
            foreach (var handle in validModules)
            {
                if (handle.IsSortingEnabled)
                {
                    m_isSortable = true;
                    break;
                }
            }

            // The command is rebuilt on each call, and its can-execute reads m_isSortable; the
            // notification lets bindings pick up the new instance.
            m_sortAnalysisCommand = new DelegateCommand(SortAnalysisToolbar, IsSortable);
            PropertyChanged(this, new PropertyChangedEventArgs("SortAnalysisCommand"));
        }

        /// <summary>
        /// Associates Tag to test
        /// </summary>
        public void AssociateTagToTest()
        {
           //if tag entered is a reserved tag, prompt message
            if ((string.Compare(TagText, "[SYS]deleted", StringComparison.CurrentCultureIgnoreCase) == 0)
                || (string.Compare(TagText, "deleted", StringComparison.CurrentCultureIgnoreCase) == 0)
                || (string.Compare(TagText, "Incomplete", StringComparison.CurrentCultureIgnoreCase) == 0)
                || (string.Compare(TagText, "TestMethod", StringComparison.CurrentCultureIgnoreCase) == 0))

            {
                // Reserved names are compared ignoring case under the current culture, so
                // "INCOMPLETE" is rejected too; this check runs before the empty check, and a null
                // TagText matches none of them.
                m_modalDialogService.ShowMessage(m_stringService.GetString("Cannot_Add_System_Tags"), "System Tag");
                return;
            }

            ISupportTagging<Guid> tagSupportRepository = m_testRepo as ISupportTagging<Guid>;
            // Nothing happens when the repository lacks tagging or the text is null or empty.
            if (tagSupportRepository != null && !string.IsNullOrEmpty(this.TagText))
            {
                // The duplicate check asks the repository for the test's current tags each time
                // and ignores case, so "Foo" is refused if "foo" is already stored.
                if (tagSupportRepository.GetTagsForTest(m_selectedTestDocument.Id).Contains(this.TagText, StringComparer.CurrentCultureIgnoreCase))
                {
                    // Notify that the tag is already added to test.
                    m_modalDialogService.ShowMessage(m_stringService.GetString("Tag_Already_Set"), "Duplicate Tag");
                    return;
                }

                // The repository receives the lowercased text while the new chip shows the text as
                // typed, e.g. "Foo" is stored as "foo" but displayed as "Foo"; a false return
                // leaves the text and both collections unchanged.
                if (tagSupportRepository.AddTag(m_selectedTestDocument.Id, this.TagText.ToLower()))
                {
                    var tagData = new TagData(TagText);
                    // Each chip carries its own remove command bound to RemoveTagFromTest, which
                    // expects the tag name as its parameter.
                    tagData.RemoveCommand = new DelegateCommand<object>(RemoveTagFromTest);
                    this.AllTags.Add(tagData);
                    this.RefreshTagNames();
                    
                    // Clearing goes through the property so the change notification resets the
                    // bound text box.
                    TagText = string.Empty;
                    requireRefresh = true;
                }
            }
        }

        /// <summary>
        /// Handles the close event for the command.
        /// </summary>
        private void CloseHandler()
        {
            if (this.CloseRequest != null)
            {
                // Passes whether any tag add or remove succeeded since this view model was built.
                this.CloseRequest(this, new RequireRefreshEventArgs(requireRefresh));
            }
        }

        /// <summary>
        /// Sets the validation flag.
        /// </summary>
        private bool IsSortable()
        {
            return m_isSortable;
        }

        /// <summary>
        /// Navigates to the analysis.
        /// </summary>
        private void SortAnalysisToolbar()
        {
            // Sorting is signalled as a PropertyChanged named "SortAnalysis" rather than a real
            // property, so a listener on this object must act on that name.
            this.PropertyChanged(this, new PropertyChangedEventArgs("SortAnalysis"));
        }

        /// <summary>
        /// get the tags associated with the current test.
        /// </summary>
        private void GetExistingTagsForTest()
        {
            ISupportTagging<Guid> tagSupportRepository = m_testRepo as ISupportTagging<Guid>;
            // Cleared first so the method works as a reload; without tagging support the list
            // stays empty.
            this.AllTags.Clear();
            if (tagSupportRepository != null)
            {
                var existingTags = tagSupportRepository.GetTagsForTest(m_selectedTestDocument.Id);
                foreach (var tagName in existingTags)
                {
                    var tagData = new TagData(tagName);
                    tagData.RemoveCommand = new DelegateCommand<object>(RemoveTagFromTest);
                    this.AllTags.Add(tagData);
                }
            }
        }

        /// <summary>
        /// The parameter must be the tag name string; anything else becomes null. The repository is
        /// asked first whether the test has the tag, ignoring case, and then asked to remove it.
        /// Only after a successful removal is the chip looked up by trimmed, lowercased name, so a
        /// chip named "Foo " matches "foo".
        /// </summary>
        void RemoveTagFromTest(object parameter)
        {
            string tagValue = parameter as string;
            ISupportTagging<Guid> tagSupportRepository = m_testRepo as ISupportTagging<Guid>;
            
            if (tagSupportRepository != null)
            {
                if (tagSupportRepository.GetTagsForTest(this.m_selectedTestDocument.Id).Contains(tagValue, StringComparer.CurrentCultureIgnoreCase))
                {
                    if (tagSupportRepository.RemoveTag(m_selectedTestDocument.Id, tagValue))
                    {                            
                        var tagToDelete = this.AllTags.Where(t => t.Name.Trim().ToLower() == tagValue.Trim().ToLower()).FirstOrDefault();
                        if (tagToDelete != null)
                        {
                            this.AllTags.Remove(tagToDelete);                            
                            this.RefreshTagNames();
                            // The flag is set only when a matching chip was found and removed, not
                            // on repository success alone.
                            requireRefresh = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Refresh the available tag names.
        /// </summary>
        private void RefreshTagNames()
        {
            // Cleared before the support check, so the list ends up empty when the repository
            // lacks tagging.
            this.TagNames.Clear();
            ISupportTagging<Guid> tagSupportRepository = m_testRepo as ISupportTagging<Guid>;
            if (tagSupportRepository != null)
            {
                // Reading Result blocks the calling thread until the repository's asynchronous
                // query finishes.
                var all = tagSupportRepository.GetAllTagsAsync().Result;
                foreach (var tagName in all)
                {
                    this.TagNames.Add(tagName);
                }
            }
        }
    }
}
