/*
 * Applies and resets zero point offset on a test document, the first through a
 * ZeroPointOffsetViewModel and the second through a DataOffsetter. InvokeZeroPointOffsetDialog
 * builds a new view model for the given channel on every call. It either shows that view model in
 * a modal dialog for the user, or, when called from slope removal, sets the apply flag and runs
 * the apply handler directly with no dialog. Either way its result is the view model's
 * IsZeroPointOffsetApplied flag. UndoZeroPointOffset resets offsets across all non-environmental
 * channels of the document, not just one channel.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Maths;
using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;
using System.Linq;
using System.Windows.Controls;
namespace CompareModule.Services
{
    public class ZeroPointOffsetService
    {
        private readonly IStringService m_stringService;
        private ZeroPointOffsetViewModel m_zeroPointOffsetVM;
        private IView m_zeroPtOffsetView;

        /// <summary>
        /// Constructor to inject services
        /// </summary>
        public ZeroPointOffsetService(IStringService stringService)
        {
            m_stringService = stringService;
        }

        public ZeroPointOffsetViewModel ZeroPointOffsetVM { get { return m_zeroPointOffsetVM; } set { m_zeroPointOffsetVM = value; } }

        /// <summary>
        /// Method to invoke Zero Point Offset dialog from Analysis mode
        /// </summary>
        public bool InvokeZeroPointOffsetDialog(ITestDocument currentTestDoc, string channelName, IEventAggregator eventAggregator,
            IModalDialogService mdlService, IView zpoView,
            bool isFromSlopeRemoval, bool applyzpo = true)
        {
            // Each call replaces the stored view and view model, so ZeroPointOffsetVM always
            // refers to the most recent invocation.
            m_zeroPtOffsetView = zpoView;
            m_zeroPointOffsetVM = new ZeroPointOffsetViewModel(currentTestDoc, channelName, eventAggregator, m_stringService);
            if (!isFromSlopeRemoval)
            {
                m_zeroPtOffsetView.DataContext = m_zeroPointOffsetVM;
                mdlService.ShowDialog(m_zeroPtOffsetView as UserControl, true);
            }
            else
            {
                // applyzpo defaults to true, so slope-removal callers apply the offset unless they
                // explicitly pass false.
                m_zeroPointOffsetVM.ApplyZeroPointOffset = applyzpo;
                m_zeroPointOffsetVM.HandleApplyChangesCommand();
            }
            // In dialog mode this is read after ShowDialog returns, so it reflects the user's
            // decision rather than the initial state.
            return m_zeroPointOffsetVM.IsZeroPointOffsetApplied;
        }

        /// <summary>
        /// Method to reset the Datum offset to original
        /// </summary>
        public void UndoZeroPointOffset(ITestDocument currentTestDoc, IEventAggregator eventAggregator)
        {
            // Get the channels that are not environmental channels
            // For example, we need to filter away temperature channels.
            var channelNames =
                from ch in currentTestDoc.Channels
                where !ChannelLibrary.IsEnvironmentalChannel(ch.Value)
                select ch.Key;

            // ToList evaluates the filtered query once, so the offsetter receives a fixed list of
            // channel names instead of a deferred query.
            var offsetter = new DataOffsetter(currentTestDoc, channelNames.ToList());

            // Reset any datum offset
            offsetter.UndoOffset();
        }
    }
}
