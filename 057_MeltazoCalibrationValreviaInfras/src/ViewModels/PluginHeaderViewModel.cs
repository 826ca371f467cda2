/*
 * Holds a bindable title and an exit command for a plugin header; running the command raises
 * ExitEvent for any subscriber. The container and event aggregator are only checked for null and
 * are not kept.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    using System;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Commands;    
    using System.Windows.Input;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;


    public class PluginHeaderViewModel : BindableBase
    {
        /// <summary>
        /// Starts with an empty handler so HandleExit can raise the event when no subscriber is
        /// attached.
        /// </summary>
        public event EventHandler ExitEvent = delegate { };

        private string m_title;

        public PluginHeaderViewModel(IUnityContainer container, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(container, "container");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");            
            ExitCommand = new DelegateCommand(HandleExit);
        }

        public ICommand ExitCommand { get; private set; }

        public string Title
        {
            get
            {
                return m_title;
            }

            set
            {
                // SetProperty raises a notification only when the new title differs from the
                // stored one.
                SetProperty(ref m_title, value);
            }
        }

        public void HandleExit()
        {
            this.ExitEvent(this, new EventArgs());
        }

       
    }
}
