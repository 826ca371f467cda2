namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows.Input;
    using Infrastructure.Interfaces;
    using Microsoft.Practices.Prism.Commands;

    /// <summary>
    /// View model for a control that shows a menu.
    /// </summary>
    public class CommandMenuViewModel
    {
        /// <summary>
        /// Initializes a new instance of the CommandMenuViewModel class.
        /// </summary>
        /// <param name="commands">The commands to create menu items for.</param>
        /// <param name="arguments">The arguments to pass to the command.</param>
        public CommandMenuViewModel(IEnumerable<IApplicationCommand> commands, IPluginArguments arguments)
        {
            // A null sequence throws here; a null entry inside it throws later, when
            // CommandMenuElement is constructed for it.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(commands, "commands");
            // The list is built at once, so every element exists before the observable collection
            // is created from it.
            var commandMenuElements = commands.Select(command => new CommandMenuElement(command, arguments)).ToList();
            this.Elements = new ObservableCollection<CommandMenuElement>(commandMenuElements);

            this.HomeCommand = new DelegateCommand(this.HomeHandler);
        }

        /// <summary>
        /// The external event to subscribe to.
        /// </summary>
        public event EventHandler ExitEvent = (c, e) => { };

        /// <summary>
        /// Gets or sets the items to show buttons for.
        /// </summary>
        public ObservableCollection<CommandMenuElement> Elements { get; set; }

        /// <summary>
        /// Gets or sets the home command.
        /// </summary>
        /// <value>
        /// The home command.
        /// </value>
        public ICommand HomeCommand { get; set; }

        /// <summary>
        /// Fires the event to handle the home button operation.
        /// </summary>
        private void HomeHandler()
        {
            // Going home only raises ExitEvent; the subscriber is responsible for tearing down the
            // views.
            this.ExitEvent(this, EventArgs.Empty);
        }
    }
}
