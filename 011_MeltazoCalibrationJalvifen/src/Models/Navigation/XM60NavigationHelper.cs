/*
 * Extends the base navigation helper with an alignment step for XM60 tests: it adds an ALIGN entry
 * and gates moves out of that step on the alignment view model's checks. The current step is
 * tracked in the string CurrentState, and ALIGN and DEFINE are the values this class tests.
 * Leaving ALIGN for define-test or data capture requires CheckAlignment to pass, and entering
 * ALIGN from DEFINE requires the CanNavigateToAlignCommand checks. When a move is refused the
 * state is left unchanged, but a CurrentState change is still raised so bound navigation controls
 * refresh to the current step.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.Jalvifen.ViewModels.XM60;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Models.Navigation
{
    public class XM60NavigationHelper : BaseNavigationHelper
    {
        private XM60AlignmentViewModel m_alignmentViewModel;
        private CanNavigateToAlignCommand m_canNavigateToAlignCommand;

        public ICommand NavigateToAlignmentCommand { get; set; }

        public XM60NavigationHelper(IUnityContainer container, IRegionManager regionManager,
            IEventAggregator eventAggregator, CanNavigateToCaptureCommand canNavigateToCapture, 
            CanNavigateToAlignCommand canNavigateToAlign) : 
            base(container, regionManager, eventAggregator, canNavigateToCapture)
        {
            Guard.ArgumentNotNull(canNavigateToAlign);

            // Resolved from the container at construction; this helper shares state with the
            // alignment view only if the container hands both the same instance.
            m_alignmentViewModel = container.Resolve<XM60AlignmentViewModel>();
            m_canNavigateToAlignCommand = canNavigateToAlign;

            PopulateXM60NavigationCommands();
        }

        private bool CanNavigateToAlign()
        {
            return m_canNavigateToAlignCommand.Evaluate();
        }

        private void PopulateXM60NavigationCommands()
        {
            // Index 100 places ALIGN after every entry with a lower index once the list is sorted.
            Commands.Add(new NavigationCommand(new StrongRefDelegateCommand(HandleNavigateToAlignment, CanNavigateToAlign),
                    "ALIGN", Resources.Navigation_Alignment, 100, "ALIGN"));

            // Rebuilds the list in index order so the added entry does not simply sit at the end.
            SetCommands(new ObservableCollection<NavigationCommand>(Commands.OrderBy(x => x.Index).ToList()));
        }

        protected override void HandleNavigateToDefineTest()
        {
            // From any state but ALIGN this goes straight to the base handler; from ALIGN it does
            // so only if alignment passes, otherwise it reveals the extra alignment controls.
            if (CurrentState != "ALIGN" || CheckAlignment())
            {
                base.HandleNavigateToDefineTest();
            }
            else
            {
                m_alignmentViewModel.AdditionalAlignmentControlsVisible = true;
                RaisePropertyChanged("CurrentState");
            }
        }

        protected override void HandleNavigateToDataCapture()
        {
            // From ALIGN alignment must pass, and from DEFINE the capture checks must pass; any
            // other state is refused.
            if ((CurrentState == "ALIGN" && CheckAlignment()) ||
                (CurrentState == "DEFINE" && CanNavigateToCapture()))
            {
                base.HandleNavigateToDataCapture();
            }
            else
            {
                // If the alignment check fails, indicate that on the alignment page
                if (CurrentState == "ALIGN")
                {
                    m_alignmentViewModel.AdditionalAlignmentControlsVisible = true;
                }

                RaisePropertyChanged("CurrentState");
            }
        }

        private void HandleNavigateToAlignment()
        {
            // From DEFINE the align checks must pass; from any other state the alignment view is
            // shown without a check.
            if (CurrentState != "DEFINE" || CanNavigateToAlign())
            {
                RegionManager.RequestNavigate(RegionNames.TestFlowContentRegion, "XM60AlignmentView");
                CurrentState = "ALIGN";
            }
            // Raised in both branches, so a refused move still makes bindings re-read
            // CurrentState.
            RaisePropertyChanged("CurrentState");
        }

        internal override bool CheckAlignment()
        {
            // With no XM60 connection alignment is not checked and the method returns true, so
            // navigation is not blocked.
            if (m_alignmentViewModel.ConnectionStatus != ConnectionStatus.Connected)
            {
                return true;
            }

            // Passes if the verification call succeeds or all three axis flags are set; for
            // example, if verification returns false but straightness, yaw and pitch are all
            // aligned, the check still passes.
            if (m_alignmentViewModel.VerifyXM60Alignment() ||
                (m_alignmentViewModel.IsStraightnessAligned && m_alignmentViewModel.IsYawAligned &&
                    m_alignmentViewModel.IsPitchAligned))
            {
                // Ambient-light monitoring is cancelled on a passing check, but only when its
                // cancel command currently allows execution.
                if (m_alignmentViewModel.MonitorAmbientLightCommand.CancelCommand.CanExecute(null))
                {
                    m_alignmentViewModel.MonitorAmbientLightCommand.CancelCommand.Execute(null);
                }

                return true;
            }

            return false;
        }
    }
}
