#region using
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
//using Meltazo.Calibration.Valrevia.UserControls;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
#endregion

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Sorting the analysis shortcut is dynamic in analysis tool bar.
    /// </summary>
    public class SortAnalysisModulesVM : BindableBase, ICloseableView
    {
        /// <summary>
        /// Analysis module
        /// </summary>
        private ListCollectionView m_analysisModules;
        /// <summary>
        /// Analysis modules.
        /// </summary>
        private IList<AnalysisPosition> m_analysisPositions;
        /// <summary>
        /// Can go up button.
        /// </summary>
        private bool m_canGoUp;
        /// <summary>
        /// Can move down button.
        /// </summary>
        private bool m_canMoveDown;
        /// <summary>
        /// Check can save.
        /// </summary>
        private bool m_canSave;
        /// <summary>
        /// Close command 
        /// </summary>
        private DelegateCommand m_closeCommand;
        /// <summary>
        /// Move down command for moving analysis module down.
        /// </summary>
        private DelegateCommand m_moveDownCommand;
        /// <summary>
        /// Move up command for moving analysis module up.
        /// </summary>
        private DelegateCommand m_moveUpCommand;
        /// <summary>
        /// refresh analysis toolbar to apply sorting analysis changes.
        /// </summary>
        private bool m_refreshAnalysisToolbar;
        /// <summary>
        /// Request view close.
        /// </summary>
        private bool m_requestViewClose;
        /// <summary>
        /// save the changes.
        /// </summary>
        private DelegateCommand m_saveCommand;
        /// <summary>
        /// string service
        /// </summary>
        IStringService m_stringService;
        private string analysisMeasurementGroup = string.Empty;

        /// <summary>
        /// Sort analysis modules view model constructor.
        /// </summary>
        /// <param name="validModuleGuids">Valid analysis module Ids</param>
        /// <param name="validModules">valid analysis modules.</param>
        /// <param name="measurementType">measurement type</param>
        /// <param name="stringService">string service</param>
        public SortAnalysisModulesVM(List<Guid> validModuleGuids, List<ReviewCommand> validModules, string measurementType, IStringService stringService)
        {
            m_stringService = stringService;

            // Starts empty so the loaders below can append to it; the later Count checks treat
            // zero entries as "nothing built from the valid modules, fall back to the saved
            // group".
            m_analysisPositions = new List<AnalysisPosition>();
            // Kept so that saving can find this group again by name in
            // SortAnalysisManager.Instance.AnalysisGroups.
            analysisMeasurementGroup = measurementType;
            //load measurement group.
            LoadMeasurementGroup(measurementType, validModules, validModuleGuids);
             
            //sort res modules.
            m_analysisPositions = m_analysisPositions.OrderBy(M => M.Position).ToList();

            // Only entries present at construction are subscribed; IsVisible changes on them
            // enable Save even when nothing has moved.
            foreach (AnalysisPosition module in m_analysisPositions)
            {
                module.PropertyChanged += Position_PropertyChanged;
            }

            //commands
            m_moveDownCommand = new DelegateCommand(MoveDownHandler, CanMovetoDown);
            // The move commands read m_canGoUp and m_canMoveDown, which only SetCommandStatus
            // sets, so both stay disabled until a row becomes current.
            m_moveUpCommand = new DelegateCommand(MoveUpHandler, CanMoveUp);
            // Save is enabled by a move, a visibility change or an add of new modules, and
            // disabled again after saving.
            m_saveCommand = new DelegateCommand(SaveCommandHandler, CanSaveChanges);
            m_closeCommand = new DelegateCommand(CloseView);

            //Populating the view for analysis modules.
            m_analysisModules = new ListCollectionView(m_analysisPositions.ToList());
            // The view is a snapshot copy of m_analysisPositions, so a change to the list does not
            // reach the view until a new ListCollectionView is built, as the move handlers do.
            AnalysisModules.CurrentChanged += AnalysisModules_CurrentChanged;

            // Position -1 means nothing is selected; this runs SetCommandStatus, which then
            // disables both move commands.
            AnalysisModules.MoveCurrentToPosition(-1);
        }

        /// <summary>
        /// Analysis modules.
        /// </summary>
        public ListCollectionView AnalysisModules
        {
            get { return m_analysisModules; }
            set { m_analysisModules = value; }
        }

        /// <summary>
        /// Analysis positions.
        /// </summary>
        public IList<AnalysisPosition> AnalysisPositions
        {
            get { return m_analysisPositions; }
        }

        /// <summary>
        /// Check can save.
        /// </summary>
        public bool CanSave
        {
            get { return m_canSave; }
            set { m_canSave = value; }
        }

        /// <summary>
        /// Return close command
        /// </summary>
        public DelegateCommand CloseCommand
        {
            get { return m_closeCommand; }
            set { m_closeCommand = value; }
        }

        /// <summary>
        /// Move down command.
        /// </summary>
        public ICommand MoveDownCommand
        {
            get { return m_moveDownCommand; }
        }

        /// <summary>
        /// Move up command.
        /// </summary>
        public ICommand MoveUpCommand
        {
            get { return m_moveUpCommand; }
        }

        /// <summary>
        /// refresh sort analysis tool if changed.
        /// </summary>
        public bool RefreshAnalysisToolbar
        {
            get { return m_refreshAnalysisToolbar; }
            set { m_refreshAnalysisToolbar = value; }
        }

        /// <summary>
        /// Ask to close the view.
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
                OnPropertyChanged(() => RequestViewClose);
            }
        }

        /// <summary>
        /// Save command. 
        /// </summary>
        public ICommand SaveCommand
        {
            get { return m_saveCommand; }
        }

        /// <summary>
        /// Retunrs the Title.
        /// </summary>
        public string Title
        {
            get
            {
                // The title is looked up through the string service by key, so it follows the
                // settings culture; the view name below is fixed text.
                return m_stringService.GetSettingsCultureString("SortAnalysisModules");
            }
        }

        /// <summary>
        /// Returns view name.
        /// </summary>
        public string ViewName
        {
            get { return "Sort analysis standards"; }
        }

        public int ViewRank
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Adding the new analysis module.
        /// </summary>
        /// <param name="measurementGroup">selected measurement group.</param>
        /// <param name="analysisModulesToAdd">analysis modules to adding sorting tab</param>
        private void AddNewAnalysisInSortingModule(AnalysisGroupInfo measurementGroup, List<ISortableAnalysisModule> analysisModulesToAdd)
        {
            // With nothing to add, the group is left untouched and no replacement of
            // AnalysisGroups happens.
            if (analysisModulesToAdd.Count > 0)
            {
                foreach (ISortableAnalysisModule analysisModule in analysisModulesToAdd)
                {
                    //Adding the analysis to the sort Analysis Manager.
                    AnalysisPosition analysisPosition = new AnalysisPosition();
                    analysisPosition.AnalysisGuid = analysisModule.Id;
                    analysisPosition.IsVisible = true;
                    analysisPosition.AnalysisName = analysisModule.ShortName;
                    // New entries take position 0, so after the stable sort below they come ahead
                    // of every saved entry, in the order they were found.
                    analysisPosition.Position = 0;
                    measurementGroup.AnalysisPositions.Add(analysisPosition);
                }


                // All entries are kept, hidden ones included, ordered by their position.
                var viewAnalysisPositions = from module in measurementGroup.AnalysisPositions
                                                      orderby module.Position
                                                      select module;
                                                               
                List<AnalysisPosition> lstAnalysisPositions = new List<AnalysisPosition>();                                                               
                foreach (AnalysisPosition addedModule in viewAnalysisPositions)
                {
                    lstAnalysisPositions.Add(addedModule);
                }

                //insert analysis in sort analysis manager.
                measurementGroup.AnalysisPositions.Clear();
                // Clearing and refilling keeps the same list instance, so any other holder of
                // measurementGroup.AnalysisPositions sees the new order.
                measurementGroup.AnalysisPositions.AddRange(lstAnalysisPositions);

                //update last changes ot the analysis modules in sort analysis
                List<AnalysisGroupInfo> newGroups = new List<AnalysisGroupInfo>();
                // Rebuilds the group list with this group in place of the one of the same name;
                // all other groups keep their order and instances.
                foreach (AnalysisGroupInfo groupInfo in SortAnalysisManager.Instance.AnalysisGroups)
                {
                    if (groupInfo.MeasurementGroupName == measurementGroup.MeasurementGroupName)
                    {
                        newGroups.Add(measurementGroup);
                    }
                    else
                    {
                        newGroups.Add(groupInfo);
                    }
                }
                SortAnalysisManager.Instance.AnalysisGroups = newGroups;

            }
        }

        /// <summary>
        /// Analysis modules selection is changed.
        /// </summary>
        /// <param name="sender">sender.</param>
        /// <param name="e">event args</param>
        private void AnalysisModules_CurrentChanged(object sender, EventArgs e)
        {
            SetCommandStatus();
        }

        /// <summary>
        /// check Can Moveto down or not based on the reorder.
        /// </summary>
        /// <returns>true/false</returns>
        private bool CanMovetoDown()
        {
            return m_canMoveDown;
        }

        /// <summary>
        /// Check can move up the analysis 
        /// </summary>
        /// <returns>true/false</returns>
        private bool CanMoveUp()
        {
            return m_canGoUp;
        }

        /// <summary>
        /// To check save changes 
        /// </summary>
        /// <returns>true/false</returns>
        private bool CanSaveChanges()
        {
            return CanSave;
        }

        /// <summary>
        /// Close the sort analysis modules window
        /// </summary>
        private void CloseView()
        {
            RequestViewClose = true;
        }

        /// <summary>
        /// to get avade analysis modules.
        /// </summary>
        /// <param name="validModuleIds">valid Module ids.</param>
        /// <returns>valid analysis modules</returns>
        private List<ISortableAnalysisModule> FindAllValidAnalysisModules(List<Guid> validModuleIds)
        {
            List<ISortableAnalysisModule> sortableAnalysisModules = new List<ISortableAnalysisModule>();
            foreach (Guid moduleId in validModuleIds)
            {
                // Output follows the order of validModuleIds; an id with no match among
                // ValidSortableAnalysisModules is skipped, and an id given twice is added twice.
                foreach (ISortableAnalysisModule module in SortAnalysisManager.ValidSortableAnalysisModules)
                {
                    if (moduleId == module.Id)
                    {
                        sortableAnalysisModules.Add(module);
                    }
                }
            }
            return sortableAnalysisModules;
        }

        /// <summary>
        /// Finding the analysis modules to be add in sorting tab.
        /// </summary>
        /// <param name="vaildAnalysisModules">valid analysis modules.</param>
        /// <param name="measurementGroup">selected measurement group.</param>
        /// <returns>Analysis modules to be add</returns>
        private List<ISortableAnalysisModule> FindModulesToAdd(List<ISortableAnalysisModule> vaildAnalysisModules,
                                                                AnalysisGroupInfo measurementGroup)
        {
            List<ISortableAnalysisModule> analysisModulesToAdd = new List<ISortableAnalysisModule>();
            bool isAnalysisAvilable = false;
            foreach (ISortableAnalysisModule analysisModule in vaildAnalysisModules)
            {
                // The flag is set only after a non-matching entry, so it stays set from the
                // previous module when the group has no positions; a match clears it and stops the
                // scan.
                foreach (AnalysisPosition analysis in measurementGroup.AnalysisPositions)
                {
                    if (analysisModule.Id == analysis.AnalysisGuid)
                    {
                        isAnalysisAvilable = false;
                        break;
                    }

                    isAnalysisAvilable = true;
                }
                if (isAnalysisAvilable)
                {
                    analysisModulesToAdd.Add(analysisModule);
                }
            }
            return analysisModulesToAdd;
        }

        /// <summary>
        /// Finding the analysis module to be removed from sorting tab.
        /// </summary>
        /// <param name="vaildAnalysisModules">valid analysis modules.</param>
        /// <param name="measurementGroup">measurement group</param>
        /// <returns>Analysis modules to be removed</returns>
        private List<AnalysisPosition> FindModulesToRemove(List<ISortableAnalysisModule> vaildAnalysisModules,
                                                                AnalysisGroupInfo measurementGroup)
        {
            List<AnalysisPosition> analysisModulesToRemove = new List<AnalysisPosition>();
            bool isAnalysisFound = false;
            foreach (AnalysisPosition analysisPosition in measurementGroup.AnalysisPositions)
            {
                // Same flag pattern as FindModulesToAdd: an entry is marked for removal only when
                // at least one valid module was checked and none matched.
                foreach (ISortableAnalysisModule analysisModule in vaildAnalysisModules)
                {
                    if (analysisModule.Id == analysisPosition.AnalysisGuid)
                    {
                        isAnalysisFound = false;
                        break;
                    }

                    isAnalysisFound = true;
                }
                if (isAnalysisFound)
                {
                    analysisModulesToRemove.Add(analysisPosition);
                }
            }
            return analysisModulesToRemove;
        }

        /// <summary>
        /// Gets the measurement group.
        /// </summary>
        /// <param name="measurementGroupName">measurement group name.</param>
        /// <returns>Measurement Group</returns>
        private AnalysisGroupInfo GetMeasurementGroup(string measurementGroupName)
        {
            // First match by name wins; null when no group has this name, which the callers only
            // reach after IsMeasurementGroupAvailable returned true.
            foreach (AnalysisGroupInfo measurementGroup in SortAnalysisManager.Instance.AnalysisGroups)
            {
                if (measurementGroupName == measurementGroup.MeasurementGroupName)
                {
                    return measurementGroup;
                }
            }
            return null;
        }

        /// <summary>
        /// Checking the measurement gorup is available or not.
        /// </summary>
        /// <param name="measurementGroup">measurement group name.</param>
        /// <returns>true/false</returns>
        private bool IsMeasurementGroupAvailable(string measurementGroup)
        {
            bool isFound = false;
            // A null or empty group list counts as "not found", so a first use always goes down
            // the new-group path.
            if (SortAnalysisManager.Instance.AnalysisGroups != null && SortAnalysisManager.Instance.AnalysisGroups.Count > 0)
            {
                for (int i = 0; i < SortAnalysisManager.Instance.AnalysisGroups.Count; i++)
                {
                    if (measurementGroup == SortAnalysisManager.Instance.AnalysisGroups[i].MeasurementGroupName)
                    {
                        isFound = true;
                        break;
                    }
                }
            }
            return isFound;
        }

        /// <summary>
        /// Load the measurement group.
        /// </summary>
        /// <param name="measurementGroup">measurement group</param>
        /// <param name="validModules">valid modules</param>
        /// <param name="validModuleIds">valid module ids</param>
        private void LoadMeasurementGroup(string measurementGroup, List<ReviewCommand> validModules, List<Guid> validModuleIds)
        {
            //Validate modules that selected measurement group contains.
            ValiateModules(measurementGroup, validModules, validModuleIds);

            // ValiateModules has already added and removed entries for an existing group, so this
            // check sees the updated group.
            if (!IsMeasurementGroupAvailable(measurementGroup))
            {
                //adding as the new measurement group.
                for (int i = 0; i < validModules.Count; i++)
                {
                    // validModules and validModuleIds are read by the same index, so they must be
                    // the same length and in the same order; Position starts at the list order, 0
                    // for the first.
                    m_analysisPositions.Add(new AnalysisPosition()
                    {
                        AnalysisGuid = validModuleIds[i],
                        AnalysisName = validModules[i].Name,
                        Position = i,
                        IsVisible = validModules[i].IsSelected
                    }
                    );
                }
            }
            else
            {
                // Runs for an existing group and adds only valid ids that group does not yet hold;
                // for example, with ids A, B, C and a saved group holding A and C, only B is added
                // here, with Position 1.
                UpdateAnalysisPositionIfGroupNotExist(measurementGroup, validModules, validModuleIds);
            }
            
            if (m_analysisPositions.Count != 0 && IsMeasurementGroupAvailable(measurementGroup))
            {
                // Entries missing from an existing group are appended to that group, and the
                // whole group is then loaded below.
                GetMeasurementGroup(measurementGroup).AnalysisPositions.AddRange(m_analysisPositions);
                m_analysisPositions.Clear();
            }
            else if (m_analysisPositions.Count != 0)
            {
                // The built list is added as a new group entry under this name, sharing the
                // list instance with m_analysisPositions.
                SortAnalysisManager.Instance.AnalysisGroups.Add(new AnalysisGroupInfo()
                {   
                    MeasurementGroupName = measurementGroup,
                    AnalysisPositions = m_analysisPositions as List<AnalysisPosition>
                });
            }

            // Applies only when m_analysisPositions is empty here; the saved entries are then copied
            // into new AnalysisPosition objects, so edits here do not change the stored group
            // until Save.
            ShowPreviousSavedStatusOfAnalysisGroups(measurementGroup);
        }

        private void UpdateAnalysisPositionIfGroupNotExist(string measurementGroup, List<ReviewCommand> validModules,
                                                           List<Guid> validModuleIds)
        {
            int selectedMeasurementGroup = 0;
            // If no name matches, index 0 is used, so the comparison runs against the first group
            // in the list.
            if (SortAnalysisManager.Instance.AnalysisGroups.Count > 0)
            {
                for (int i = 0; i < SortAnalysisManager.Instance.AnalysisGroups.Count; i++)
                {
                    if (measurementGroup == SortAnalysisManager.Instance.AnalysisGroups[i].MeasurementGroupName)
                    {
                        selectedMeasurementGroup = i;
                        break;
                    }
                }
            }

            for (int i = 0; i < validModuleIds.Count; i++)
            {
                bool isGuidFound = false;

                foreach (AnalysisPosition checkPosition in SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions)
                {
                    if (checkPosition.AnalysisGuid.Equals(validModuleIds[i]))
                    {
                        isGuidFound = true;
                        break;
                    }
                }

                if (!isGuidFound)
                {
                    m_analysisPositions.Add(new AnalysisPosition()
                    {
                        AnalysisGuid = validModuleIds[i],
                        AnalysisName = validModules[i].Name,
                        Position = i,
                        IsVisible = validModules[i].IsSelected
                    }
                    );
                }
            }
        }

        /// <summary>
        /// Show previous saved state of analysis groups.
        /// </summary>
        /// <param name="measurementGroup">measurement group.</param>
        private void ShowPreviousSavedStatusOfAnalysisGroups(string measurementGroup)
        {
            if (m_analysisPositions.Count == 0)
            {
                // Stays -1 when the name is not found, and then nothing is copied.
                int selectedMeasurementGroup = -1;
                for (int i = 0; i < SortAnalysisManager.Instance.AnalysisGroups.Count; i++)
                {
                    if (measurementGroup == SortAnalysisManager.Instance.AnalysisGroups[i].MeasurementGroupName)
                    {
                        selectedMeasurementGroup = i;
                        break;
                    }
                }

                for (int i = 0; selectedMeasurementGroup >= 0 && i < SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions.Count; i++)
                {
                    m_analysisPositions.Add(new AnalysisPosition()
                    {
                        AnalysisGuid = SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions[i].AnalysisGuid,
                        AnalysisName = SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions[i].AnalysisName,
                        Position = SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions[i].Position,
                        IsVisible = SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions[i].IsVisible
                    });
                }
            }
        }

        /// <summary>
        /// Move down the fields from the list on UI
        /// </summary>
        private void MoveDownHandler()
        {
            int position = AnalysisModules.CurrentPosition;
            // Also true at position -1 when the view is empty, since Count - 1 is -1 there.
            if (position != AnalysisModules.Count - 1)
            {
                AnalysisPosition module = m_analysisPositions[position];
                m_analysisPositions.RemoveAt(position);
                m_analysisPositions.Insert(position + 1, module);

                // Positions are renumbered from 0 after each move so that Position always equals
                // the list index, which the constructor sort and the toolbar order depend on.
                for (int i = 0; i < m_analysisPositions.Count; i++)
                {
                    m_analysisPositions[i].Position = i;
                }

                this.m_canSave = true;

                // A fresh view is needed because the old one holds a copy of the list; its handler
                // is attached before MoveCurrentTo so selection and command state follow the moved
                // row.
                m_analysisModules = new ListCollectionView(m_analysisPositions.ToList());
                AnalysisModules.CurrentChanged += AnalysisModules_CurrentChanged;
                OnPropertyChanged(() => AnalysisModules);
                AnalysisModules.MoveCurrentTo(module);
            }
        }

        /// <summary>
        /// Move up the fields from the list on UI
        /// </summary>
        private void MoveUpHandler()
        {
            int position = AnalysisModules.CurrentPosition;
            // At -1 nothing is selected; the move-up command is disabled then, so this guard
            // covers only the top row.
            if (position != 0)
            {
                AnalysisPosition field = m_analysisPositions[position];
                m_analysisPositions.RemoveAt(position);
                m_analysisPositions.Insert(position - 1, field);

                for (int i = 0; i < m_analysisPositions.Count; i++)
                {
                    this.m_analysisPositions[i].Position = i;
                }

                this.m_canSave = true;

                // Same rebuild as moving down: new snapshot view, handler attached, binding
                // notified, then the moved row reselected.
                m_analysisModules = new ListCollectionView(m_analysisPositions.ToList());
                AnalysisModules.CurrentChanged += AnalysisModules_CurrentChanged;
                OnPropertyChanged(() => AnalysisModules);
                AnalysisModules.MoveCurrentTo(field);
                SetCommandStatus();
            }
        }

        /// <summary>
        /// One of the property has changed.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event args</param>
        private void Position_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only IsVisible enables Save; Position changes from moves also raise PropertyChanged
            // but are handled by the move handlers.
            if (e.PropertyName == "IsVisible")
            {
                this.m_canSave = true;
                m_saveCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Save command handler
        /// </summary>
        private void SaveCommandHandler()
        {
            bool isFound = false;
            SortAnalysisModel sortAnalysisModel = SortAnalysisManager.Instance;
            int selectedMeasurementGroup = 0;
            //find the measurement group.
            for (; selectedMeasurementGroup < SortAnalysisManager.Instance.AnalysisGroups.Count; selectedMeasurementGroup++)
            {
                if (analysisMeasurementGroup == SortAnalysisManager.Instance.AnalysisGroups[selectedMeasurementGroup].MeasurementGroupName)
                {
                    isFound = true;
                    break;
                }
            }

            if (isFound)
            {
                // The group found first by name receives the view's source list, which is the
                // snapshot copy holding the current order and visibility; the as-cast yields null
                // if the source is not a List.
                sortAnalysisModel.AnalysisGroups[selectedMeasurementGroup].AnalysisPositions = this.AnalysisModules.SourceCollection as List<AnalysisPosition>;
            }

            SortAnalysisManager.Instance = sortAnalysisModel;
            this.m_canSave = false;
            // Read by the caller after the view closes to decide whether the toolbar must be
            // rebuilt.
            m_refreshAnalysisToolbar = true;
            m_saveCommand.RaiseCanExecuteChanged();
            // Clearing the selection goes through SetCommandStatus and disables both move commands
            // before the view closes.
            AnalysisModules.MoveCurrentToPosition(-1);
            RequestViewClose = true;
        }

        /// <summary>
        /// To set commands status.
        /// </summary>
        private void SetCommandStatus()
        {
            int position = AnalysisModules.CurrentPosition;
            int count = AnalysisModules.Count - 1;

            // The end check comes first, so a single-row list at position 0 gets move-up on and
            // move-down off.
            if (position == count)
            {
                m_canMoveDown = false;
                m_canGoUp = true;
            }
            else if (position == 0)
            {
                m_canMoveDown = true;
                m_canGoUp = false;
            }
            else if (position == -1)
            {
                m_canMoveDown = false;
                m_canGoUp = false;
            }
            else
            {
                m_canGoUp = true;
                m_canMoveDown = true;
            }

            m_moveDownCommand.RaiseCanExecuteChanged();
            m_moveUpCommand.RaiseCanExecuteChanged();
            m_saveCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Updating the analysis modules by finding newly adding and removing of analysis modules.
        /// </summary>
        /// <param name="measurementGroupName">selected measurement group name</param>
        /// <param name="validModules">valid analysis modules</param>
        /// <param name="validModuleIds">valid analysis module ids</param>
        private void ValiateModules(string measurementGroupName, List<ReviewCommand> validModules, List<Guid> validModuleIds)
        {
            //if measurement group available then all analysis records are available.
            if (IsMeasurementGroupAvailable(measurementGroupName))
            {
                List<ISortableAnalysisModule> vaildAnalysisModules = FindAllValidAnalysisModules(validModuleIds);
                AnalysisGroupInfo measurementGroup = GetMeasurementGroup(measurementGroupName);
                // Both lists are taken from the group before it is changed, so a new module cannot
                // be listed for removal in the same pass.
                List<ISortableAnalysisModule> analysisModulesToAdd = FindModulesToAdd(vaildAnalysisModules, measurementGroup);
                List<AnalysisPosition> analysisModulesToDDelete = FindModulesToRemove(vaildAnalysisModules, measurementGroup);
                // Adding runs before removing; the add step may replace the AnalysisGroups list,
                // which is why the removal looks the group up again by name.
                AddNewAnalysisInSortingModule(measurementGroup, analysisModulesToAdd);
                measurementGroup = RemoveAnalysisFromSortingModule(measurementGroup, analysisModulesToDDelete);
            }
        }

        /// <summary>
        /// Remove new analysis modules from sort analysis 
        /// </summary>
        /// <param name="measurementGroup">selected measurement group</param>
        /// <param name="analysisModulesToDelete">analysis modules to delete.</param>
        private AnalysisGroupInfo RemoveAnalysisFromSortingModule(AnalysisGroupInfo measurementGroup, List<AnalysisPosition> analysisModulesToDelete)
        {
            //Select new measurement group
            measurementGroup = GetMeasurementGroup(measurementGroup.MeasurementGroupName);

            //remove the analysis modules.
            foreach (AnalysisPosition moduleToDelete in analysisModulesToDelete)
            {
                // Removal is by AnalysisPosition reference, so only entries still present after
                // the add step's visibility filter are removed.
                if (measurementGroup.AnalysisPositions.Contains(moduleToDelete))
                {
                    measurementGroup.AnalysisPositions.Remove(moduleToDelete);
                }
            }

            List<AnalysisGroupInfo> newGroups = new List<AnalysisGroupInfo>();
            foreach (AnalysisGroupInfo groupInfo in SortAnalysisManager.Instance.AnalysisGroups)
            {
                if (groupInfo.MeasurementGroupName == measurementGroup.MeasurementGroupName)
                {
                    newGroups.Add(measurementGroup);
                }
                else
                {
                    newGroups.Add(groupInfo);
                }
            }
            SortAnalysisManager.Instance.AnalysisGroups = newGroups;
            return measurementGroup;
        }
    }
}
