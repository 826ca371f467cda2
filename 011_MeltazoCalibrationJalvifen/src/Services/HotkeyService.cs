using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Windows;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Properties;

using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing a hotkey service.
    /// </summary>
    public class HotkeyService
    {
        /// <summary>
        /// The control to handle hotkeys for.
        /// </summary>
        private DependencyObject m_control;

        /// <summary>
        /// The event aggregator
        /// </summary>
        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// The localized resource service
        /// </summary>
        private ILocalizedResourceService m_localizedResourceService;

        /// <summary>
        /// The interaction service
        /// </summary>
        private IInteractionService m_InteractionService;

        /// <summary>
        /// Indicates if we running XC-Calibrate or XC-Capture Lite
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        private bool m_isLite;

        /// <summary>
        /// Constructor with required initialization parameters.
        /// </summary>
        /// <param name="control">Control to handle hotkeys for.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="localizedResourceService">Localised resource service to resolve manuals and help</param>
        /// <param name="interactionService">Interaction service to display message boxes</param>
        /// <param name="isLite">a flag indicating if we are running in XC-Calibrate lite mode</param>
        public HotkeyService(DependencyObject control, IEventAggregator eventAggregator, ILocalizedResourceService localizedResourceService, IInteractionService interactionService, bool isLite)
        {
            Guard.ArgumentNotNull(control, "control");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(localizedResourceService, "localizedResourceService");
            Guard.ArgumentNotNull(interactionService, "interactionService");

            m_control = control;
            m_eventAggregator = eventAggregator;
            m_localizedResourceService = localizedResourceService;
            m_InteractionService = interactionService;
            m_isLite = isLite;

            // The Preview handler sees keys before child controls do, so the hotkeys work wherever
            // focus is inside the control.
            Keyboard.AddPreviewKeyDownHandler(m_control, OnKeyDownHandler);

            // F1 publishes this event and is then handled here, so any other publisher of the
            // event also opens the manual.
            m_eventAggregator.GetEvent<ViewHelpManualRequestedEvent>().Subscribe(this.ShowHelpManual);
            m_eventAggregator.GetEvent<ViewOnlineHelpManualRequestedEvent>().Subscribe(this.ShowOnlineHelpManual);
        }

        /// <summary>
        /// Load the local pdf file into a child window asynchronously
        /// </summary>
        /// <param name="obj">Mandatory eventargs arg not used.</param>
        private void ShowHelpManual(EventArgs obj)
        {
            var pdfFilePath = m_localizedResourceService.ResolveHelpManualPath();

            // A missing file produces a warning instead of an exception from Process.Start.
            if (!File.Exists(pdfFilePath))
            {
                m_InteractionService.ShowMessageBox(Resources.Warning_NoManualFound, Resources.Title_Warning, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            // Launch process using default Pdf reader that uses pdffilepath as arguments.
            try
            {
                // With the shell default, the path opens in whichever application is associated
                // with .pdf files.
                Process.Start(new ProcessStartInfo(pdfFilePath));
            }
            catch (System.ComponentModel.Win32Exception)
            {
                //This will catch the temporary, but observed issue whereby if there are quick constructions of this instance, an exception would occur.
                //exception handled gracefully.
                m_InteractionService.ShowMessageBox(Resources.Warning_NoManualFound, Resources.Title_Warning, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Show the online help manual in the browser.
        /// </summary>
        /// <param name="obj">Mandatory eventargs arg not used.</param>
        private void ShowOnlineHelpManual(EventArgs obj)
        {
            // Test to see which address is viable
            if (IsWebPageLive(OnlineHelpAddresses.LiveManual.AbsoluteUri))
            {
                Process.Start(OnlineHelpAddresses.LiveManual.AbsoluteUri);
            }
            else
            {
                Process.Start(OnlineHelpAddresses.Alternative.AbsoluteUri);
            }
        }

        /// <summary>
        /// Button down or mouse button down handler that handles hot keys
        /// </summary>
        /// <param name="sender">The sender<see cref="object"/></param>
        /// <param name="e">The e<see cref="KeyEventArgs"/></param>
        private void OnKeyDownHandler(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.F1:
                    m_eventAggregator.GetEvent<ViewHelpManualRequestedEvent>().Publish(EventArgs.Empty);
                    break;

                // F9 and End are only forwarded. Their subscribers decide what to do.
                case Key.F9:
                    m_eventAggregator.GetEvent<ManualTriggerRequestedEvent>().Publish(EventArgs.Empty);
                    break;

                case Key.End:
                    m_eventAggregator.GetEvent<EndKeyEvent>().Publish(EventArgs.Empty);
                    break;
            }
        }

        /// <summary>
        /// Checks if webpage with given url is live
        /// Returns true/false to match availabity of webpage.
        /// </summary>
        /// <param name="url">Url of webpage to check for</param>
        /// <returns>Returns true if it is live.</returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private static bool IsWebPageLive(string url)
        {
            try
            {
                var request = WebRequest.Create(url);
                using (var response = request.GetResponse() as HttpWebResponse)
                {
                    //check the HTTP resposne sent by the server of the live page
                    if ((response != null) && (response.StatusCode == HttpStatusCode.OK))
                    {
                        return true;
                    }
                }
            }
            catch
            {
                //no action required
            }
            
            return false;
        }
    }
}
