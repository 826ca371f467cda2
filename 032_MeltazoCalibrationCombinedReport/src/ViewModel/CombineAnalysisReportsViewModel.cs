#region UsingDirectives

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Xml;
using System.Xml.Serialization;
using GongSolutions.Wpf.DragDrop;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.CombinedReport.Services;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

#endregion

namespace Meltazo.Calibration.CombinedReport.ViewModel
{
    /// <summary>
    /// View model for choosing a channel and ordering the analysis reports combined into one
    /// printed report; the chosen order and selections are kept per channel in a list of groups
    /// that is saved on print and reloaded on construction.
    /// </summary>
    public class CombineAnalysisReportsViewModel : BindableBase, ICloseableView, IDropTarget
    {
        #region Fields

        /// <summary>
        /// Static but reassigned by every constructor, so all instances share whichever service was
        /// created last.
        /// </summary>
        private static XmlSortModuleGroupInfoSerializationService m_serializationService;
        private readonly List<IAnalysisPrintModule> m_analysisPrintModules;
        private readonly Dictionary<string, string> m_channelsInfo;
        private readonly IStringService m_stringService;
        private readonly ITest m_test;
        private bool m_canSave;
        private ListCollectionView m_channelNames;
        private string m_currentChannelName;
        private Visibility m_isWatermarkVisible;
        private List<PrintableModulesGroup> m_moduleGroupForAllChannels;
        private PrintableModulesGroup m_moduleGroupForCurrentChannel;
        private bool m_requestViewClose;
        private List<AnalysisModuleData> m_sourceAnalysisPositions;
        private List<AnalysisModuleData> m_targetAnalysisPositions;
        private IBusyWindowIndicator m_busyWindowIndicator;

        #endregion Fields

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="CombineAnalysisReportsViewModel"/> class.
        /// </summary>
        /// <param name="analysisPrintModules">The analysis print modules.</param>
        /// <param name="test">The test.</param>
        /// <param name="stringService">The string service.</param>
        /// <param name="busyWindowIndicator">Busy Indicator Service</param>
        public CombineAnalysisReportsViewModel(List<IAnalysisPrintModule> analysisPrintModules, ITest test, IStringService stringService, IBusyWindowIndicator busyWindowIndicator)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(analysisPrintModules, "analysisPrintModules");
            Guard.ArgumentNotNull(stringService, "stringService");
            Guard.ArgumentNotNull(busyWindowIndicator, "busyWindowIndicator");
            m_targetAnalysisPositions = new List<AnalysisModuleData>();
            m_sourceAnalysisPositions = new List<AnalysisModuleData>();
            m_stringService = stringService;

            // Must exist before the saved-groups file is loaded just below.
            m_serializationService = new XmlSortModuleGroupInfoSerializationService();

            this.m_busyWindowIndicator = busyWindowIndicator;

            this.m_test = test;
            TestTitle = this.m_test.TestDoc.Name;

            this.m_analysisPrintModules = analysisPrintModules;

            CloseCommand = new DelegateCommand(CloseView);
            PrintCommand = new DelegateCommand(PrintCommandHandler, CanPrintChanges);

            // The saved groups are loaded before the channel list is built, because selecting the
            // first channel reads them through ChannelNames_CurrentChanged.
            if (File.Exists(XmlSortModuleGroupInfoSerializationService.GetFilePath(false)))
            {
                m_moduleGroupForAllChannels = m_serializationService.Load(false);
            }

            // Load may return null; an empty list keeps later loops over all channels from
            // failing.
            if (m_moduleGroupForAllChannels == null)
            {
                m_moduleGroupForAllChannels = new List<PrintableModulesGroup>();
            }

            // Runs once with empty source and target lists so both collections exist before a
            // channel is selected.
            PopulateModuleList();

            m_channelsInfo = LoadChannelNames();

            var keys = new List<string>();
            keys.AddRange(m_channelsInfo.Keys.ToList());

            // With no channels the view stays null, so ChannelName's setter would throw when
            // called.
            if (keys.Count > 0)
            {
                m_channelNames = new ListCollectionView(keys);
                m_channelNames.CurrentChanged += new EventHandler(ChannelNames_CurrentChanged);
                // Moving to position 0 raises CurrentChanged, which fills the source and target
                // lists for the first channel.
                m_channelNames.MoveCurrentToPosition(0);
            }

            // Keeps the name picked by the first channel selection, whose lists are shown; with
            // no channels the name is empty.
            m_currentChannelName = m_currentChannelName ?? string.Empty;
            this.OnPropertyChanged(() => this.AnalysisModuleDetails);
            this.OnPropertyChanged(() => this.TargetAnalysisModuleDetails);
        }

        /// <summary>
        /// Gets or sets the analysis module details.
        /// </summary>
        /// <value>
        /// The analysis module details.
        /// </value>
        public ObservableCollection<AnalysisModuleData> AnalysisModuleDetails
        {
            get; 
            private set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance can save.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance can save; otherwise, <c>false</c>.
        /// </value>
        public bool CanSave
        {
            get
            { 
                return m_canSave;
            }

            set
            {
                m_canSave = value;
            }
        }

        /// <summary>
        /// Gets or sets the name of the channel.
        /// </summary>
        /// <value>
        /// The name of the channel.
        /// </value>
        public string ChannelName
        {
            get
            {
                return m_currentChannelName;
            }

            set
            {
                m_currentChannelName = value;
                // Passes the channel key into a view whose items are display names, so the current
                // item moves only when the two strings match.
                this.ChannelNames.MoveCurrentTo(m_currentChannelName);
            }
        }

        /// <summary>
        /// Gets or sets the channel names.
        /// </summary>
        /// <value>
        /// The channel names.
        /// </value>
        public ICollectionView ChannelNames
        {
            get
            {
                return m_channelNames;
            }

            set
            {
                // Any view that is not a ListCollectionView is stored as null.
                this.m_channelNames = value as ListCollectionView;
                OnPropertyChanged(() => this.ChannelNames);
            }
        }

        /// <summary>
        /// Gets or sets the CloseCommand
        /// </summary>
        public DelegateCommand CloseCommand
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is watermark visible.
        /// </summary>
        public Visibility IsWatermarkVisible
        {
            get
            {
                return m_isWatermarkVisible;
            }

            set
            {
                m_isWatermarkVisible = value;
                OnPropertyChanged(() => this.IsWatermarkVisible);
            }
        }

        /// <summary>
        /// Gets or sets the print modules group for all channels.
        /// </summary>
        /// <value>
        /// The print modules group for all channels.
        /// </value>
        public List<PrintableModulesGroup> ModuleGroupForAllChannels
        {
            get
            {
                return m_moduleGroupForAllChannels;
            }

            set
            {
                this.m_moduleGroupForAllChannels = value;
            }
        }

        /// <summary>
        /// Gets or sets the print modules group for current channel.
        /// </summary>
        /// <value>
        /// The print modules group for current channel.
        /// </value>
        public PrintableModulesGroup ModuleGroupForCurrentChannel
        {
            get
            {
                return m_moduleGroupForCurrentChannel;
            }

            set
            {
                this.m_moduleGroupForCurrentChannel = value;
            }
        }

        /// <summary>
        /// Gets or sets the PrintCommand
        /// </summary>
        public DelegateCommand PrintCommand
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [request view close].
        /// </summary>
        public bool RequestViewClose
        {
            get
            {
                return m_requestViewClose;
            }

            set
            {
                m_requestViewClose = value;
                OnPropertyChanged(() => this.RequestViewClose);
            }
        }

        /// <summary>
        /// Gets or sets the target analysis module details.
        /// </summary>
        /// <value>
        /// The target analysis module details.
        /// </value>
        public ObservableCollection<AnalysisModuleData> TargetAnalysisModuleDetails
        {
            get; 
            private set;
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        public string Title
        {
            get
            {
                return "Combined Analysis Report";
            }
        }

        /// <summary>
        /// Starts with an empty handler so it can be raised without a null check when no subscriber
        /// is attached.
        /// </summary>
        public event EventHandler<ChannelNameEventArgs> PrintEvent = (n, e) => { };

        /// <summary>
        /// Gets or sets the title of the test.
        /// </summary>
        public string TestTitle
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is busy.
        /// </summary>
        public bool IsLoading
        {
            get;
            private set;
        }

        #endregion Constructor

        #region Deserialize

        /// <summary>
        /// Deserializes the specified path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <exception cref="System.InvalidOperationException">Error attempting to load the selected file.</exception>
        public void Deserialize(string path)
        {
            this.ValidateFilePath(path);

            XmlReader xmlReader = null;

            // The reader is closed in finally even when CanDeserialize fails and the exception
            // below is thrown.
            try
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<PrintableModulesGroup>));
                xmlReader = XmlReader.Create(path);

                // Only the loaded list is replaced; the current channel's group and the shown
                // lists keep their earlier contents.
                if (xmlSerializer.CanDeserialize(xmlReader))
                {
                    m_moduleGroupForAllChannels = (List<PrintableModulesGroup>)xmlSerializer.Deserialize(xmlReader);
                }
                else
                {
                    throw new InvalidOperationException(m_stringService.GetString("ErrorFileLoading"));
                }
            }
            finally
            {
                if (xmlReader != null)
                {
                    xmlReader.Close();
                }
            }
        }

        #endregion Deserialize

        #region DragDrop

        /// <summary>
        /// Defines the method to be called when an item is dropped within the bounds of this     
        /// drop target. In your implementation of this function, you can use the 
        /// provided information to complete the operation.
        /// </summary>
        /// <param name="dropInfo">Information about a drag-and-drop operation in a template-driven collection view.</param>
        public virtual void Drop(IDropInfo dropInfo)
        {
            // The drop itself is left to the drag-and-drop library's default handling; this only
            // refreshes both bindings afterwards.
            this.OnPropertyChanged(() => this.AnalysisModuleDetails);
            this.OnPropertyChanged(() => this.TargetAnalysisModuleDetails);
        }

        /// <summary>
        /// Defines the method to be called when an item is being dragged over this     
        /// drop target. In your implementation of this function, you can use the 
        /// provided information to provide feedback to the user about 
        /// the drop operation that is being performed.
        /// </summary>
        /// <param name="dropInfo">Information about a drag-and-drop operation in a template-driven collection view.</param>
        void IDropTarget.DragOver(IDropInfo dropInfo)
        {
        }

        #endregion DragDrop

        #region Events

        /// <summary>
        /// Handles the CurrentChanged event of the AnalysisModuleDetails control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void AnalysisModuleDetails_CurrentChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Determines whether this instance can print changes.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance can print changes; otherwise, <c>false</c>.
        /// </returns>
        private bool CanPrintChanges()
        {
            return this.CanSave;
        }

        /// <summary>
        /// Handles the CurrentChanged event of the ChannelNames control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void ChannelNames_CurrentChanged(object sender, EventArgs e)
        {
            // The "any" option clears the channel name, which leaves both lists empty.
            if ((this.m_channelNames != null) && (this.m_channelNames.CurrentItem != null))
            {
                if (this.m_channelNames.CurrentItem.ToString().Equals(m_stringService.GetString("SelectionOptionAny")))
                {
                    m_currentChannelName = string.Empty;
                }
                else
                {
                    // Items are display names; the dictionary maps each one back to the channel
                    // key the test document uses.
                    m_currentChannelName = m_channelsInfo[this.m_channelNames.CurrentItem.ToString()];
                }                
            }

            // Both lists are reset before rebuilding, so nothing from the previous channel is
            // carried over.
            m_sourceAnalysisPositions = new List<AnalysisModuleData>();
            m_targetAnalysisPositions = new List<AnalysisModuleData>();

            m_moduleGroupForCurrentChannel = this.GetCurrentChannelModuleGroupInfo();
            GetAnalysisPositions();

            // Print is enabled only when the rebuilt target list is not empty.
            if (m_targetAnalysisPositions.Count == 0)
            {
                m_canSave = false;
            }
            else
            {
                m_canSave = true;
            }

            this.PrintCommand.RaiseCanExecuteChanged();
            // New collections are built last, after both position lists have been filled.
            this.PopulateModuleList();
        }
        
        /// <summary>
        /// Handles the CurrentChanged event of the Children control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void Children_CurrentChanged(object sender, EventArgs e)
        {
            // The sender is the children collection that changed; ranks are renumbered 0, 1, 2 in
            // its current order.
            IEnumerable<ChildrenData> childrenList = sender as IEnumerable<ChildrenData>;
            int index = 0;

            if (childrenList != null)
            {
                foreach (ChildrenData data in childrenList)
                {
                    data.PostionRank = index;

                    index++;
                }
            }
        }

        /// <summary>
        /// Closes the view.
        /// </summary>
        private void CloseView()
        {
            RequestViewClose = true;
        }

        /// <summary>
        /// Returns null for a null module; callers that set properties on the result assume a
        /// non-null module.
        /// </summary>
        private AnalysisModuleData ConvertToModuleData(IAnalysisPrintModule module)
        {
            AnalysisModuleData analysisModule = null;
            List<ChildrenData> childrenData = new List<ChildrenData>();

            if (module != null)
            {
                // Find Children info.
                var reportNames = module.GetPrintableReportNames(this.m_test as AnalysisTestDocument);

                foreach (var i in reportNames)
                {
                    ChildrenData data = new ChildrenData();

                    data.Name = i.Key;
                    // Every report starts unselected with rank 0; saved choices are merged later
                    // by LoadSubAnalysisModuleData.
                    data.PostionRank = 0;
                    data.IsSelected = false;
                    data.IsApplicable = i.Value;

                    childrenData.Add(data);
                }

                // Find position rank
                ISortableAnalysisModule rankedModule = module as ISortableAnalysisModule;
                int positionRank = 0;

                if (rankedModule != null)
                {
                    positionRank = rankedModule.PositionRank;
                }

                analysisModule = new AnalysisModuleData(childrenData, module.ShortName, positionRank);
                // A fresh GUID per conversion, so two conversions of the same module get different
                // contexts.
                analysisModule.DragDropContex = Convert.ToString(Guid.NewGuid());
            }

            return analysisModule;
        }

        /// <summary>
        /// Handles the PropertyChanged event of the Data control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void Data_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
        }

        /// <summary>
        /// Finds the new print analysis module for current channel.
        /// </summary>
        /// <returns></returns>
        private List<AnalysisModuleData> FindNewPrintAnalysisModuleForCurrentChannel()
        {
            // Returns valid modules whose names are absent from the saved group. With an empty
            // saved group the inner loop never runs, so nothing counts as new.
            List<AnalysisModuleData> newModuleInfo = new List<AnalysisModuleData>();

            foreach (var validAnalysisModule in this.FindValidAnalysis())
            {
                bool isNew = false;
                foreach (var savedAnalysisModule in m_moduleGroupForCurrentChannel.Modules)
                {
                    if (validAnalysisModule.ModuleName == savedAnalysisModule.ModuleName)
                    {
                        isNew = false;
                        break;
                    }
                    else
                    {
                        isNew = true;
                    }
                }

                if (isNew)
                {
                    newModuleInfo.Add(validAnalysisModule);
                }
            }

            return newModuleInfo;
        }

        /// <summary>
        /// Finds all valid analysis modules for the test.
        /// </summary>
        /// <returns>List of valid analysis models for the test</returns>
        private List<AnalysisModuleData> FindValidAnalysis()
        {
            // Returns nothing when no channel is set, since every specification is evaluated
            // against the current channel.
            List<IAnalysisPrintModule> validAnalysis = new List<IAnalysisPrintModule>();
            List<AnalysisModuleData> validAnalysisModuleData = new List<AnalysisModuleData>();

            if (string.IsNullOrEmpty(m_currentChannelName))
            {
                return validAnalysisModuleData;
            }

            AnalysisInput input = new AnalysisInput(this.m_test.TestDoc, m_currentChannelName);
            List<AnalysisInput> inputList = new List<AnalysisInput>();
            inputList.Add(input);

            foreach (var module in this.m_analysisPrintModules)
            {
                IAnalysisModule AnalysisModule = module as IAnalysisModule;

                if (AnalysisModule != null)
                {
                    // Starts at Satisfied and stops at the first NotApplicable; otherwise the greatest
                    // enum value seen is kept.
                    SpecificationConformance specConformance = SpecificationConformance.Satisfied;

                    if (AnalysisModule.Specifications != null)
                    {
                        foreach (var specification in AnalysisModule.Specifications)
                        {
                            // Overwrites the inputs on the shared specification objects with this
                            // channel before each check.
                            specification.Inputs = inputList;
                            SpecificationConformance conformance = specification.IsStatisfied();

                            if (conformance == SpecificationConformance.NotApplicable)
                            {
                                specConformance = SpecificationConformance.NotApplicable;
                                break;
                            }
                            else
                            {
                                if (conformance > specConformance)
                                {
                                    specConformance = conformance;
                                }
                            }
                        }
                    }

                    // Only modules whose specifications did not return NotApplicable are offered for
                    // combining.
                    if (specConformance != SpecificationConformance.NotApplicable)
                    {
                        validAnalysis.Add(AnalysisModule as IAnalysisPrintModule);

                        AnalysisModuleData analysisModule = ConvertToModuleData(AnalysisModule as IAnalysisPrintModule);
                        analysisModule.SpecificationConformance = specConformance;
                        validAnalysisModuleData.Add(analysisModule);
                    }
                }
                else
                {
                    // Modules that are not analysis modules are kept only when their short name
                    // matches this exact string.
                    if (module.ShortName == "Test Explorer")
                    {
                        validAnalysis.Add(module);
                        validAnalysisModuleData.Add(ConvertToModuleData(module));
                    }
                }
            }

            return validAnalysisModuleData;
        }

        /// <summary>
        /// Gets the analysis positions.
        /// </summary>
        private void GetAnalysisPositions()
        {
            // An empty name means "any", so only the target list is cleared.
            if (m_currentChannelName != "")
            {
                if (this.IsCurrentChannelAnalysisLoaded())
                {
                    foreach (var printGroup in m_moduleGroupForAllChannels)
                    {
                        if (m_currentChannelName == printGroup.ChannelName)
                        {
                            // Valid modules are fetched first so the saved children can be
                            // refreshed against the current report names.
                            var validAnalysisModules = this.FindValidAnalysis();

                            SetModulesChidren(printGroup, validAnalysisModules);
                            
                            if ((printGroup.Modules != null) && (printGroup.Modules.Count > 0))
                            {
                                this.GetTargetAnalysisPositions(printGroup, validAnalysisModules);

                                // The saved order becomes the target, and only modules unseen in
                                // the saved group are offered as sources.
                                m_sourceAnalysisPositions = FindNewPrintAnalysisModuleForCurrentChannel();
                            }
                            else
                            {
                                m_sourceAnalysisPositions = this.FindValidAnalysis();
                            }
                        }
                    }
                }
                else
                {
                    m_sourceAnalysisPositions = this.FindValidAnalysis();

                   // The new group shares its module list with the current target list, so a later
                   // in-place edit of that list shows in both.
                   m_moduleGroupForCurrentChannel = new PrintableModulesGroup();
                   m_moduleGroupForCurrentChannel.ChannelName = m_currentChannelName;
                   m_moduleGroupForCurrentChannel.Modules = m_targetAnalysisPositions;
                   
                   m_moduleGroupForAllChannels.Add(m_moduleGroupForCurrentChannel);
                }
            }
            else
            {
                m_targetAnalysisPositions = new List<AnalysisModuleData>();
            }
        }

        private void GetTargetAnalysisPositions(PrintableModulesGroup moduleGroup, List<AnalysisModuleData> vaildAnalysisModules)
        {
            // Filtering by name happens only when exactly one module is valid and the saved group
            // has at least one; otherwise the saved list is used as is, shared with the group.
            if (moduleGroup.Modules.Count >= vaildAnalysisModules.Count)
            {
                if (vaildAnalysisModules.Count == 1)
                {
                    List<AnalysisModuleData> AnalysisList = new List<AnalysisModuleData>();
                    for (int i = 0; i < moduleGroup.Modules.Count; i++)
                    {
                        for (int j = 0; j < vaildAnalysisModules.Count; j++)
                        {
                            if (moduleGroup.Modules[i].ModuleName == vaildAnalysisModules[j].ModuleName)
                            {
                                AnalysisList.Add(moduleGroup.Modules[i]);
                            }
                        }
                    }
                    m_targetAnalysisPositions = AnalysisList;
                }
                else
                {
                    m_targetAnalysisPositions = moduleGroup.Modules;
                }
                
            }
            else
            {
                m_targetAnalysisPositions = moduleGroup.Modules;
            }
        }

        /// <summary>
        /// Gets the module group info for current channel.
        /// </summary>
        /// <returns></returns>
        private PrintableModulesGroup GetCurrentChannelModuleGroupInfo()
        {
            // Returns a new, unlisted empty group when no saved group matches the channel.
            PrintableModulesGroup moduleGroup = new PrintableModulesGroup();

            if (m_moduleGroupForAllChannels != null)
            {
                foreach (var printGroup in m_moduleGroupForAllChannels)
                {
                    if (printGroup.ChannelName == m_currentChannelName)
                    {
                        moduleGroup = printGroup as PrintableModulesGroup;
                        break;
                    }
                }
            return moduleGroup;
            }
            return moduleGroup;
        }

        /// <summary>
        /// Determines whether any module is selected.
        /// </summary>
        /// <returns></returns>
        private bool IsAnyModuleSelected()
        {
            bool isSelected = false;

            // True as soon as any report in any target module of the current channel is marked
            // selected.
            foreach (var AnalysisModule in this.m_moduleGroupForCurrentChannel.Modules)
            {
                foreach (ChildrenData dataItem in AnalysisModule.Children)
                {
                    if (dataItem.IsSelected)
                    {
                        return true;
                    }
                }
            }

            return isSelected;
        }

        /// <summary>
        /// Determines whether current channel's analysis is loaded.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if [is current channel analysis loaded]; otherwise, <c>false</c>.
        /// </returns>
        private bool IsCurrentChannelAnalysisLoaded()
        {
            bool result = false;

            foreach (var printGroup in m_moduleGroupForAllChannels)
            {
                if (printGroup.ChannelName == m_currentChannelName)
                {
                    result = true;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Loads the name of the channel.
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, string> LoadChannelNames()
        {
            var channelList = new List<string>();
            var channelNames = new List<string>();
            var channelInfoList = new Dictionary<string, string>();

           // find all channels available
            if (this.m_test != null)
            {
                var testDoc = this.m_test.TestDoc;
            
                    // Both projections apply the same filter to the same dictionary, so entry i of
                    // each list belongs to the same channel.
                    channelList = testDoc.Channels.Where(ch => !ChannelLibrary.IsEnvironmentalChannel(ch.Value)).Select(ch => SettingsManager.Instance.DecodeChannelNamesToIsoStandard(ch.Value.DisplayName)).ToList();
                    channelNames = testDoc.Channels.Where(ch => !ChannelLibrary.IsEnvironmentalChannel(ch.Value)).Select(ch => ch.Key).ToList();
            }

            // Add throws when two channels decode to the same display name.
            if (channelList.Count == channelNames.Count)
            {
                for (int i = 0; i < channelList.Count; i++)
                {
                    channelInfoList.Add(channelList[i], channelNames[i]);
                }
            }

            return channelInfoList;
        }

        /// <summary>
        /// Loads the sub module  data.
        /// </summary>
        /// <param name="validAnalysisModule">The valid module.</param>
        /// <param name="lastSavedAnalysisModule">The last saved module.</param>
        private List<ChildrenData> LoadSubAnalysisModuleData(AnalysisModuleData validAnalysisModule, AnalysisModuleData lastSavedAnalysisModule)
        {
            List<ChildrenData> childrenDataList = new List<ChildrenData>();

            // Keeps the saved order and selection, drops reports that are no longer available, and
            // takes applicability from the current module.
            foreach (var savedChild in lastSavedAnalysisModule.Children)
            {
                foreach (var validChild in validAnalysisModule.Children)
                {
                    if (validChild.Name == savedChild.Name)
                    {
                        ChildrenData child = new ChildrenData();
                        child.Name = validChild.Name;
                        child.IsApplicable = validChild.IsApplicable;
                        child.IsSelected = savedChild.IsSelected;
                        child.PostionRank = savedChild.PostionRank;
                        child.PropertyChanged += new PropertyChangedEventHandler(this.Data_PropertyChanged);
                       
                        childrenDataList.Add(child);
                        break;
                    }
                }
            }

            return childrenDataList;
        }

        /// <summary>
        /// Populates the module list.
        /// </summary>
        private void PopulateModuleList()
        {
                // New collections are created every time, and handlers are attached to each;
                // OnPropertyChanged makes the view rebind.
                this.AnalysisModuleDetails = new ObservableCollection<AnalysisModuleData>(m_sourceAnalysisPositions);
                this.AnalysisModuleDetails.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(this.AnalysisModuleDetails_CurrentChanged);
                this.OnPropertyChanged(() => this.AnalysisModuleDetails);
                this.TargetAnalysisModuleDetails = new ObservableCollection<AnalysisModuleData>(m_targetAnalysisPositions);
                this.TargetAnalysisModuleDetails.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(this.TargetAnalysisModuleDetails_CurrentChanged);
                this.OnPropertyChanged(() => this.TargetAnalysisModuleDetails);
                if (TargetAnalysisModuleDetails.Count > 0)
                {
                    IsWatermarkVisible = Visibility.Hidden;
                }
                else
                {
                    IsWatermarkVisible = Visibility.Visible;
                }
            // Only source items are hooked; target items get their child handler from
            // SetModulesChidren.
            foreach (AnalysisModuleData analysisPosition in AnalysisModuleDetails)
            {
                analysisPosition.PropertyChanged += new PropertyChangedEventHandler(this.Position_PropertyChanged);
                analysisPosition.Children.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(this.Children_CurrentChanged);
            }
        }

        /// <summary>
        /// Handles the PropertyChanged event of the Position control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PropertyChangedEventArgs"/> instance containing the event data.</param>
        private void Position_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.PrintCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Prints the command handler.
        /// </summary>
        private void PrintCommandHandler()
        {
            // The save runs off the UI thread; printing is raised from the completed handler.
            System.ComponentModel.BackgroundWorker bgWorker = new System.ComponentModel.BackgroundWorker();
            bgWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.BgWorker_DoWork);
            bgWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.BgWorker_RunWorkerCompleted);
          
            bgWorker.RunWorkerAsync();
        }
        
        /// <summary>
        /// Handles the DoWork event of the BgWorker
        /// </summary>
        /// <param name="sender">source sending the event</param>
        /// <param name="e">DoWork event args</param>
        private void BgWorker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // Runs on the worker thread, so the busy indicator must tolerate calls from there.
            this.m_busyWindowIndicator.ShowBusy(m_stringService.GetStringForCulture("CombinedReportPrinting", CultureInfo.CurrentCulture));
            this.IsLoading = true;
            // The order is written into the group before saving, so the file keeps this channel's
            // target order.
            this.UpdateTheModuleSequence();
            this.UpdateSubAnalysisInfo();

            m_serializationService.Save(false, this.m_moduleGroupForAllChannels);
        }

        /// <summary>
        /// Handles the RunWorkerCompleted event of the BgWorker control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        private void BgWorker_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // Exceptions thrown here reach the caller of RunWorkerCompleted; the busy indicator is
            // still closed by finally.
            try
            {
                if (this.IsAnyModuleSelected())
                {
                    // The view closes in both branches; PrintEvent is raised only with a selected
                    // report and a set channel.
                    RequestViewClose = true;

                    if (!string.IsNullOrEmpty(this.m_currentChannelName))
                    {
                        this.PrintEvent(this, new ChannelNameEventArgs(m_currentChannelName));
                    }
                    else
                    {
                        throw new ArgumentException(this.m_stringService.GetString("Channel_name"));
                    }
                }
                else
                {
                    RequestViewClose = true;
                    throw new ArgumentException(m_stringService.GetString("NotGenerateCombineReport"));                         
                }
            }
            finally
            {
                this.m_busyWindowIndicator.Close();
                this.IsLoading = false;
            }
        }

        /// <summary>
        /// Sets the module's children info.
        /// </summary>
        /// <param name="moduleGroup">The module group.</param>
        /// <param name="vaildAnalysisModules">The vaild analysis modules.</param>
        private void SetModulesChidren(PrintableModulesGroup moduleGroup, List<AnalysisModuleData> vaildAnalysisModules)
        {
            // Saved modules that are no longer valid keep their old children and conformance.
            foreach (var savedModule in moduleGroup.Modules)
            {
                foreach (var validModule in vaildAnalysisModules)
                {
                    if (savedModule.ModuleName == validModule.ModuleName)
                    {
                        savedModule.Children = new ObservableCollection<ChildrenData>(LoadSubAnalysisModuleData(validModule, savedModule));
                        savedModule.Children.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(this.Children_CurrentChanged);
                        savedModule.SpecificationConformance = validModule.SpecificationConformance;
                    }
                }
            }
        }

        /// <summary>
        /// Handles the CurrentChanged event of the TargetAnalysisModuleDetails control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The instance containing the event data.</param>
        private void TargetAnalysisModuleDetails_CurrentChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            // Rebuilt from the bound collection, so Position follows the on-screen order, 0 to
            // Count-1.
            m_targetAnalysisPositions = new List<AnalysisModuleData>();
            for (int i = 0; i < this.TargetAnalysisModuleDetails.Count; i++)
            {
                // The new object is discarded; the element from the collection is the one given
                // the position.
                var analysisModule = new AnalysisModuleData();
                analysisModule = TargetAnalysisModuleDetails[i];
                analysisModule.Position = i;

                m_targetAnalysisPositions.Add(analysisModule);
            }

            if (m_targetAnalysisPositions.Count == 0)
            {
                m_canSave = false;
            }
            else
            {
                m_canSave = true;
            }

            this.PrintCommand.RaiseCanExecuteChanged();
           
            if (TargetAnalysisModuleDetails.Count > 0)
            {
                IsWatermarkVisible = Visibility.Hidden;
            }
            else
            {
                IsWatermarkVisible = Visibility.Visible;
            }
        }

        /// <summary>
        /// Updates the sub analysis module info.
        /// </summary>
        private void UpdateSubAnalysisInfo()
        {
            foreach (var printGroup in m_moduleGroupForAllChannels)
            {
                if (m_currentChannelName == printGroup.ChannelName)
                {
                    foreach (var savedModule in printGroup.Modules)
                    {
                        int i = 0;
                        foreach (var modulesData in savedModule.Children)
                        {
                            // Assigns each child's flag to itself, so the saved selections stay as
                            // they were.
                            savedModule.Children[i].IsSelected = modulesData.IsSelected;
                            i++;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Updates the print module sequence.
        /// </summary>
        private void UpdateTheModuleSequence()
        {
            foreach (var printGroup in m_moduleGroupForAllChannels)
            {
                if (m_currentChannelName == printGroup.ChannelName)
                {
                    // Replaces the group's list with the current target list itself, not a copy.
                    printGroup.Modules = m_targetAnalysisPositions;
                }
            }
        }

        /// <summary>
        /// Validates the file path.
        /// </summary>
        /// <param name="path">The path.</param>
        private void ValidateFilePath(string path)
        {
            Guard.ArgumentNotNullOrEmpty(path, "path");
            if (!File.Exists(path))
            {
                throw new FileNotFoundException(m_stringService.GetString("ErrorInvalidFileTitle"));
            }
        }
        #endregion Events
    }
}
