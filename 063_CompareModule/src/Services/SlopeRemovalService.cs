/*
 * Shows the slope-removal dialog for one channel and turns the user's choices into a
 * SlopeRemovalOperation. InvokeDialog reads the channel's Detrended flag and builds a fresh view
 * model seeded with the last selected method and averaging type. It binds that view model to the
 * injected view and shows the view modally. When the dialog returns, the selections are copied
 * back into the service's properties, so the next invocation starts from them.
 */
using CompareModule.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using System.Windows.Controls;

namespace CompareModule.Services
{
    public class SlopeRemovalService
    {
        private readonly IModalDialogService m_modalDialogService;
        private readonly IView m_slopeRemovalView;
        private readonly IStringService m_stringService;
        private SlopeRemovalInCompareViewModel m_slopeRemovalViewModel;

        public SlopeRemovalService(IStringService stringService, IModalDialogService modalDialogService, IView slopeRemovalView)
        {
            m_modalDialogService = modalDialogService;
            m_slopeRemovalView = slopeRemovalView;
            m_stringService = stringService;
        }

        public bool IsTestDetrended { get; set; }

        public TrendAvgCalcType SelectedAveragingType { get; set; }

        public DetrendMethod SelectedMethodType { get; set; }

        public SlopeRemovalInCompareViewModel SlopeRemovalViewModel { get { return m_slopeRemovalViewModel; } set { m_slopeRemovalViewModel = value; } }

        public ICompareViewOperation InvokeDialog(CalibrationTestDocument calibrationTestDocument, string channelName)
        {
            // The channel's current detrended state decides whether the view model keeps the
            // passed-in selections or falls back to its enum defaults.
            var _isTestDetrended = calibrationTestDocument.Channels[channelName].Detrended;

            //Instantiate SlopeRemovalInCompareViewModel and set the DataContext objects.
            m_slopeRemovalViewModel = new SlopeRemovalInCompareViewModel(_isTestDetrended,
                SelectedMethodType, SelectedAveragingType, m_stringService);
            m_slopeRemovalView.DataContext = m_slopeRemovalViewModel;
            // The results below are read right after this call, so they reflect the user's choice
            // only if the dialog has closed by the time it returns.
            m_modalDialogService.ShowDialog(m_slopeRemovalView as UserControl, true);

            SelectedAveragingType = m_slopeRemovalViewModel.AveragingType;
            SelectedMethodType = m_slopeRemovalViewModel.DetrendMethod;
            // Mirrors the dialog's SlopeRemovalEnabled value at close.
            IsTestDetrended = m_slopeRemovalViewModel.IsTestDetrended;
            // An operation is returned whether Apply or Cancel closed the dialog; callers that
            // need to tell them apart can read SlopeRemovalViewModel.IsAppliedSlopeRemoval. The
            // slope unit is taken from the current settings at the moment of this call.
            return new SlopeRemovalOperation(SelectedMethodType,
                SelectedAveragingType, SettingsManager.Instance.GetCurrentSlopeUnit());
        }
    }
}
