/*
 * Supplies the hamburger menu's commands. The about and settings commands are passed through as
 * injected. The two help commands only publish payload-free help-request events on the aggregator,
 * for another subscriber to act on.
 */
using System;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Views.Commands;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class HamburgerButtonViewModel
    {
        public HamburgerButtonViewModel(ShowAboutDialogCommand showAboutViewCommand, ModifySettingsCommand settingsCommand, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(showAboutViewCommand, "showAboutViewCommand");
            Guard.ArgumentNotNull(settingsCommand, "settingsCommand");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            m_eventAggregator = eventAggregator;
            SettingsCommand = settingsCommand;
            ShowAboutView = showAboutViewCommand;

            LaunchLocalHelp = new StrongRefDelegateCommand(HandleLaunchLocalHelp);
            LaunchOnlineHelp = new StrongRefDelegateCommand(HandleLaunchOnlineHelp);
        }

        public ICommand ShowAboutView { get; private set; }
        public ICommand LaunchLocalHelp { get; private set; }
        public ICommand LaunchOnlineHelp { get; private set; }
        public ICommand SettingsCommand { get; private set; }

        readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Online and local help differ only in the event type they publish.
        /// </summary>
        void HandleLaunchOnlineHelp()
        {
            m_eventAggregator.GetEvent<ViewOnlineHelpManualRequestedEvent>().Publish(EventArgs.Empty);
        }

        void HandleLaunchLocalHelp()
        {
            m_eventAggregator.GetEvent<ViewHelpManualRequestedEvent>().Publish(EventArgs.Empty);
        }
    }
}
