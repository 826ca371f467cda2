/*
 * Drives navigation among the test-definition pages by exposing one command per page that asks the
 * Prism region manager to show a named view in TestDefinitionContentRegion. All five page commands
 * share one CanNavigate predicate, which defers to the injected
 * CanNavigateBetweenTestLayoutNodesCommand, so any check registered there affects every page link
 * together. The constructor executes the test-information command so the region opens on that
 * page. The save command is only stored and exposed for binding.
 */
using System;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Views.Commands;

namespace Meltazo.Calibration.Jalvifen.Models.Navigation
{
    public class DefineTestNavigationHelper : ViewModelBase
    {
        private IRegionManager m_regionManager;
        private CanNavigateBetweenTestLayoutNodesCommand m_canNavigate;
        private IEventAggregator m_eventAggregator;

        public DefineTestNavigationHelper(IRegionManager regionManager, SaveTestMethodCommand saveTestMethodCommand, CanNavigateBetweenTestLayoutNodesCommand canNavigate, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(regionManager);
            Guard.ArgumentNotNull(saveTestMethodCommand);
            Guard.ArgumentNotNull(canNavigate);
            Guard.ArgumentNotNull(eventAggregator);

            m_regionManager = regionManager;
            m_canNavigate = canNavigate;
            m_eventAggregator = eventAggregator;

            SaveTestMethodCommand = saveTestMethodCommand;

            // Every page command gets the same CanNavigate delegate as its can-execute check.
            NavigateToTestInformationCommand = new StrongRefDelegateCommand(HandleNavigateToTestInformationCommand, CanNavigate);
            NavigateToMachineCommand = new StrongRefDelegateCommand(HandleNavigateToMachineCommand, CanNavigate);
            NavigateToTargetsCommand = new StrongRefDelegateCommand(HandleNavigateToTargetsCommand, CanNavigate);
            NavigateToTriggerParametersCommand = new StrongRefDelegateCommand(HandleNavigateToTriggerParametersCommand, CanNavigate);
            NavigateToGeneratePartProgramCommand = new StrongRefDelegateCommand(HandleNavigateToGeneratePartProgramCommand, CanNavigate);

            // Placed last so the region manager and every command are assigned before the first
            // navigation runs.
            NavigateToTestInformationCommand.Execute(null);
        }

        public SaveTestMethodCommand SaveTestMethodCommand { get; private set; }

        public ICommand NavigateToTestInformationCommand { get; private set; }
        public ICommand NavigateToMachineCommand { get; private set; }
        public ICommand NavigateToTargetsCommand { get; private set; }
        public ICommand NavigateToTriggerParametersCommand { get; private set; }
        public ICommand NavigateToGeneratePartProgramCommand { get; private set; }

        public bool CanNavigate()
        {
            // True when no checks are registered, false as soon as one registered check returns
            // false.
            return m_canNavigate.Evaluate();
        }

        private void HandleNavigateToTestInformationCommand()
        {
            // The view name is the key Prism uses to find the view, so it must match the name
            // under which that view is registered.
            m_regionManager.RequestNavigate(RegionNames.TestDefinitionContentRegion, "TestInfoView");
        }

        private void HandleNavigateToMachineCommand()
        {
            m_regionManager.RequestNavigate(RegionNames.TestDefinitionContentRegion, "EditMachineAxisDefinitionView");
        }

        private void HandleNavigateToTargetsCommand()
        {
            m_regionManager.RequestNavigate(RegionNames.TestDefinitionContentRegion, "TestTargetsView");
        }

        private void HandleNavigateToTriggerParametersCommand()
        {
            m_regionManager.RequestNavigate(RegionNames.TestDefinitionContentRegion, "TestTriggerParametersView");
        }

        private void HandleNavigateToGeneratePartProgramCommand()
        {
            m_regionManager.RequestNavigate(RegionNames.TestDefinitionContentRegion, "PartProgramView");
            // Published after the navigation request, so subscribers are notified each time the
            // part-program page is chosen.
            m_eventAggregator.GetEvent<PartProgramGeneratorOnFocusEvent>().Publish(EventArgs.Empty);
        }
    }
}
