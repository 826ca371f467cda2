namespace Meltazo.Calibration.Valrevia.TestExplorer
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Windows;
    using Infrastructure.Constants;
    using Infrastructure.Entities;
    using Infrastructure.EventHandlers;
    using Infrastructure.Interfaces;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using Model.Interface;
    using Model.Test;
    using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;

    /// <summary>
    /// Controller class to create and layout and manage the viewmodels presented in the review screen.
    /// </summary>
    public class ReviewController
    {
        /// <summary>
        /// The region used for the buttons containing the views and commands to run analyses methods.
        /// </summary>
        private readonly IRegion m_actionRegion;

        /// <summary>
        /// Dictionary of all known and loaded analyses modules.
        /// </summary>
        private readonly IDictionary<Guid, IAnalysisModule> m_analysisModules;

        /// <summary>
        /// The name of the channel being currently reviewed, this is currently set to causality forthe datacollection module.
        /// </summary>
        private readonly string m_channel;

        /// <summary>
        /// The unit container.
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The event aggregator.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// The modal display service.
        /// </summary>
        private readonly IModalDialogService m_modalDlgService;

        /// <summary>
        /// The region containing the command viewmodels.
        /// </summary>
        private readonly IRegion m_region;

        /// <summary>
        /// The test document used by the modules running on the data.
        /// </summary>
        private readonly ITest m_test;

        /// <summary>
        /// The currently executing analysis module.
        /// </summary>
        private IAnalysisModule m_currentAnalysis;

        /// <summary>
        /// The currently displayed measurement view.
        /// </summary>
        private IView m_measurementView;

        /// <summary>
        /// The currently displayed measurement viewmodel.
        /// </summary>
        private MeasurementViewModel m_measurementViewModel;

        /// <summary>
        /// The currently displayed review toolbar viewmodel.
        /// </summary>
        private ReviewToolbarViewModel m_toolbarViewModel;

        /// <summary>
        ///  String service.
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// Initialises a new instance of the <see cref="ReviewController"/> class.
        /// </summary>
        /// <param name="revCmdRegion">The region used for the view containing the named commands that run analysis modules or display the measurment in a graph.</param>
        /// <param name="cmdActionRegion">The region used for the buttons containing the views and commands that run analysis methods.</param>
        /// <param name="channel">The name of the channel being currently reviewed, this is currently set tocausality for the datacollection module.</param>
        /// <param name="test">The test document used by the modules running on the data. </param>
        /// <param name="modules">A dictionary of all known and loaded analyses modules.</param>
        /// <param name="modalDialogService">The modal dialog service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="container">The unity container.</param>
        public ReviewController(IRegion revCmdRegion, IRegion cmdActionRegion, string channel, ITest test, IDictionary<Guid, IAnalysisModule> modules, IModalDialogService modalDialogService, IEventAggregator eventAggregator, IUnityContainer container)
        {
            this.m_test = test;
            this.m_actionRegion = cmdActionRegion;
            this.m_region = revCmdRegion;
            this.m_channel = channel;
            this.m_analysisModules = modules;
            this.m_modalDlgService = modalDialogService;
            this.m_eventAggregator = eventAggregator;
            this.m_container = container;
            this.m_stringService = container.Resolve<IStringService>();
            this.ValidModules = new List<ReviewCommand>();
        }

        /// <summary>
        /// Gets the currently executing analysis module.
        /// </summary>
        public IAnalysisModule CurrentAnalysis
        {
            get { return this.m_currentAnalysis; }
        }

        /// <summary>
        /// Gets the currently displayed measurement view.
        /// </summary>
        public IView MeasurementView
        {
            get { return this.m_measurementView; }
        }

        /// <summary>
        /// Gets the currently displayed measurement viewmodel.
        /// </summary>
        public MeasurementViewModel MeasurementViewModel
        {
            get { return this.m_measurementViewModel; }
        }

        /// <summary>
        /// Gets a reference to the currently running reviewview.
        /// </summary>
        public ReviewToolbarViewModel ReviewToolbarVM
        {
            get { return this.m_toolbarViewModel; }
        }

        /// <summary>
        /// Gets the valid module Iguids.
        /// </summary>
        public List<Guid> ValidModuleGuids { get; private set; }

        /// <summary>
        /// Gets the valid modules.
        /// </summary>
        public List<ReviewCommand> ValidModules { get; private set; }

        /// <summary>
        /// Inserts the reveiw toolbox.
        /// </summary>
        public void PopulateReviewToolbar()
        {
            // Without a channel nothing is built, so m_toolbarViewModel stays null and Refresh
            // would fail on it until a toolbar has been populated.
            if (string.IsNullOrEmpty(this.m_channel))
            {
                return;
            }

            var axInput = new AnalysisInput(this.m_test.TestDoc, this.m_channel);
            var input = new List<AnalysisInput>();
            input.Add(axInput);

            // ValidModuleGuids and ValidModules are rebuilt on every call, so a second call
            // starts from empty lists.
            this.ValidModuleGuids = new List<Guid>();
            this.ValidModules = new List<ReviewCommand>();
            
            // Must run before SortAnalysesModules, which can only rank the commands
            // GetValidModules has already added to ValidModules.
            this.GetValidModules(input);

            // The sort only writes PositionRank and IsSelected from saved preferences; the list
            // order itself is unchanged here and is left to the toolbar viewmodel.
            this.SortAnalysesModules();

            // Create the toolbar
            this.m_toolbarViewModel = new ReviewToolbarViewModel(this.ValidModules, this.IsRawViewSupported());
            this.m_toolbarViewModel.CommandExecute += new EventHandler<UniqueItemSelectedEventArgs>(this.ToolbarVM_CommandExecute);

            var toolbarView = this.m_region.GetView("ReviewToolbar") as IView;
            if (toolbarView != null)
            {
                // Any earlier toolbar is removed first so that adding a new view under the same
                // "ReviewToolbar" name does not collide in the region.
                this.m_region.Remove(toolbarView);
            }

            toolbarView = this.m_container.Resolve<IView>("ReviewNavigationControl");
            toolbarView.DataContext = this.m_toolbarViewModel;

            this.m_region.Add(toolbarView, "ReviewToolbar");
            m_region.Activate(toolbarView);
        }

        /// <summary>
        /// Refreshes this instance.
        /// </summary>
        public void Refresh()
        {
            if (this.m_toolbarViewModel.CurrentCommand == "RAW")
            {
                this.PopulateMeasurementView(this.m_channel);
            }
            else
            {
                this.PopulateAnalysisModules();
            }
        }

        /// <summary>
        /// Unloads this instance.
        /// </summary>
        internal void Unload()
        {
            object toolbarView = m_region.GetView("ReviewToolbar");
            if (toolbarView != null)
            {
                m_region.Remove(toolbarView);
            }

            if (m_toolbarViewModel != null)
            {
                // Detaching the handler keeps a discarded toolbar viewmodel from calling back into
                // this controller.
                m_toolbarViewModel.CommandExecute -= this.ToolbarVM_CommandExecute;
                m_toolbarViewModel = null;
            }
        }

        /// <summary>
        /// Determines whether the currently selected channel is dynamic.
        /// For dynamicchannels the raw data view is replaced with the dynamic view that emphasises the
        /// average encoder position of each cycle.
        /// </summary>
        /// <returns>True if the raw data view should be made available for the currently selected channel.</returns>
        private bool IsRawViewSupported()
        {
            // For the flatness channels we do not provide a raw encoder view, only the streamline tool
            if (this.m_test.TestDoc.Channels[this.m_channel].Name.Equals("Flatness"))
            {
                // The "Flatness" check comes first, so a Flatness channel never offers the raw
                // view, whether or not it is dynamic.
                return false;
            }

            // Dynamic channels get no raw view either; both checks index Channels by m_channel, so
            // that channel must exist in the test document.
            if (this.m_test.TestDoc.Channels[this.m_channel].IsDynamic)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Populates a list of buttons containinmg the analysis command that can be run on the document.
        /// </summary>
        private void PopulateAnalysisModules()
        {
            // Find the module that produced this command and execute it.
            foreach (var module in this.m_analysisModules.Values)
            {
                if (module.ShortName == this.m_toolbarViewModel.CurrentCommand)
                {
                    // Unload then Initialise gives the selected module a fresh state before it
                    // analyses the current channel again.
                    module.Unload();
                    module.Initialise();
                    this.m_currentAnalysis = module;
                    // The cast yields null when the test is not an AnalysisTestDocument, and that
                    // null is what the module receives.
                    module.Analyse(this.m_test as AnalysisTestDocument, null, this.m_channel, null, null);
                    break;
                }
            }
        }

        /// <summary>
        /// Creates the view and the viewmodel then add them to the region.
        /// </summary>
        /// <param name="channelName">Name of the encoder channel to display.</param>
        private void PopulateMeasurementView(string channelName)
        {
            // Create the new viewmodel for this view.
            this.m_measurementViewModel = new MeasurementViewModel(this.m_test as AnalysisTestDocument, channelName, m_eventAggregator, this.m_stringService);
            this.m_measurementView = this.m_container.Resolve<IView>("MeasurementView");

            this.m_measurementView.DataContext = this.m_measurementViewModel;

            // find the current view and remove it. This may not work as we will need to remove the commands as well once they are separated.
            var currentView = m_actionRegion.GetView("Measurement: ");
            if (currentView != null)
            {
                this.m_actionRegion.Remove(currentView);
            }

            // An analysis view is removed as well, so that only the measurement view stays in the
            // action region.
            var analysisView = m_actionRegion.GetView("Meltazo anlaysis");
            if (analysisView != null)
            {
                this.m_actionRegion.Remove(analysisView);
            }

            // And add the new view.
            this.m_actionRegion.Add(this.m_measurementView, "Measurement: ");
            this.m_actionRegion.Activate(this.m_measurementView);
        }

        /// <summary>
        /// Processes the command.
        /// </summary>
        /// <param name="cmd">The CMD.</param>
        private void ProcessCommand(string cmd)
        {
            try
            {
                // "RAW" unloads every analysis module before showing the measurement view, so no
                // analysis stays active behind it.
                if (cmd == "RAW")
                {
                    // Unload any analyses modules then populate the raw view.
                    this.UnloadAnalysesModules();
                    this.PopulateMeasurementView(this.m_channel);
                }
                else if (cmd != "Compare")
                {
                    // The active module is unloaded first, wherever it sits in the dictionary.
                    if (this.m_currentAnalysis != null)
                    {
                        this.m_currentAnalysis.Unload();
                    }

                    // Find the module that produced this command and execute it.
                    foreach (var module in this.m_analysisModules.Values)
                    {
                        // Modules met before the match are unloaded; those after the break, other
                        // than the active one, keep their state, and the matched one is unloaded
                        // and then initialised.
                        module.Unload();
                        if (module.ShortName.Equals(cmd))
                        {
                            module.Initialise();
                            this.m_currentAnalysis = module;
                            module.Analyse(this.m_test as AnalysisTestDocument, null, this.m_channel, null, null);
                            break;
                        }
                    }
                }
            }
            catch (DuplicateNameException ex)
            {
                this.m_modalDlgService.ShowMsg(this.m_stringService.GetString("ErrorInvalidFileMsg") + "\n" + ex.Message, this.m_stringService.GetString("ErrorInvalidFileTitle"), MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Sorts the analyses modules.
        /// </summary>
        private void SortAnalysesModules()
        {
            // With no saved preferences the ranks and visibility set in GetValidModules are kept
            // as they are.
            if (SortAnalysisManager.Instance.AnalysisGroups == null)
            {
                return;
            }

            if (SortAnalysisManager.Instance.AnalysisGroups.Count == 0)
            {
                return;
            }

            // Find the type of the meauresment being analysed.
            foreach (AnalysisGroupInfo analysisGroupInfo in SortAnalysisManager.Instance.AnalysisGroups)
            {
                // Only sort the modules relevant to the measurement being reviewed.
                if (analysisGroupInfo.MeasurementGroupName != this.GetMeasurenetType())
                {
                    continue;
                }

                foreach (var analysisPosition in analysisGroupInfo.AnalysisPositions)
                {
                    for (int i = 0; i < this.ValidModules.Count; i++)
                    {
                        // Matching is by name, so every command with that name takes the saved
                        // visibility and position.
                        if (this.ValidModules[i].Name == analysisPosition.AnalysisName)
                        {
                            this.ValidModules[i].IsSelected = analysisPosition.IsVisible;
                            this.ValidModules[i].PositionRank = analysisPosition.Position;
                        } 
                    }                    
                }
            }
        }

        /// <summary>
        /// Retrrives the measurment type.
        /// </summary>
        /// <returns>string type.</returns>
        private string GetMeasurenetType()
        {
            // The checks are not exclusive, and the last match wins: a channel that is both linear
            // and straightness is reported as "Straightness".
            string type = string.Empty;
            if (ChannelLibrary.IsAngularChannel(m_channel))
            {
                type = "Angular";
            }

            if (ChannelLibrary.IsLinearChannel(m_channel))
            {
                type = "Linear";
            }

            if (ChannelLibrary.IsStraightnessChannel(m_channel))
            {
                type = "Straightness";
            }
            return type;
        }

        /// <summary>
        /// Populates a list of buttons containinmg the analysis command that can be run on the document.
        /// </summary>
        private void GetValidModules(List<AnalysisInput> inputs)
        {
            // Find the modules that can be associated with this channel and create the appropriate viewmodel.
            foreach (var module in this.m_analysisModules.Values)
            {
                var currentMessage = string.Empty;
                // Starts at Full, and a spec result replaces it only when it compares greater, so
                // the worst non-None conformance is kept with its spec name as the message.
                var worstResult = SpecificationConformance.Satisfied;

                // A module with no specifications stays at Full and is always listed.
                if (module.Specifications != null)
                {
                    foreach (var spec in module.Specifications)
                    {
                        // An input can appear multiple times, eg X can be found as a linear and an angular channel, or both Angular forward and backward can be seen as inputs to some modules.
                        spec.Inputs = inputs;
                        var result = spec.IsStatisfied();
                        // A single None result ends the check and leaves the module off the
                        // toolbar; the command built here is never added.
                        if (result == SpecificationConformance.NotApplicable)
                        {
                            // only one specification must be statisfied.
                            worstResult = SpecificationConformance.NotApplicable;
                            var modRcmd = new ReviewCommand(module.ShortName, module.IconPath)
                            {
                                SpecificationState = worstResult,
                                Message = currentMessage,
                                NotApplicable = true
                            };

                            break;
                        }
                        else if (result > worstResult)
                        {
                            worstResult = result;
                            currentMessage = spec.Name;
                        }
                    }
                }

                // Only modules with no None result reach the toolbar and the GUID list.
                if (worstResult != SpecificationConformance.NotApplicable)
                {
                    this.ValidModuleGuids.Add(module.Id);

                    var modRvCmd = new ReviewCommand(module.ShortName, module.IconPath)
                    {
                        SpecificationState = worstResult,
                        Message = currentMessage
                    };

                    var sortableAnalysisModule = module as ISortableAnalysisModule;
                    if (sortableAnalysisModule != null)
                    {
                        // Found a sortable analysis module.
                        modRvCmd.PositionRank = sortableAnalysisModule.PositionRank;
                        modRvCmd.IsSelected = sortableAnalysisModule.IsSelected;
                        modRvCmd.IsSortingEnabled = true;
                    }
                    else if (module != null)
                    {
                        // Found an analysis module that is not sortert. It always appears on the toolbar.
                        modRvCmd.IsSelected = true;
                        modRvCmd.IsSortingEnabled = false;
                    }

                    // With no failing spec name, the short name is used as the tooltip message.
                    if (string.IsNullOrEmpty(modRvCmd.Message))
                    {
                        modRvCmd.Message = module.ShortName;
                    }

                    this.ValidModules.Add(modRvCmd);
                }
            }
        }

        /// <summary>
        /// Event handles the CommandExecute event of the toolbarviewmodel.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="UniqueItemSelectedEventArgs"/> instance containing the event data.</param>
        private void ToolbarVM_CommandExecute(object sender, UniqueItemSelectedEventArgs e)
        {
            // Empty or missing ids are ignored, so the check below always passes.
            if (e == null || string.IsNullOrEmpty(e.StrId))
            {
                return;
            }

            if (!string.IsNullOrEmpty(e.StrId))
            {
                this.ProcessCommand(e.StrId);
            }
        }

        /// <summary>
        /// Unloads the analyses modules.
        /// </summary>
        private void UnloadAnalysesModules()
        {
            foreach (var module in m_analysisModules.Values)
            {
                module.Unload();
            }
        }
    }
}
