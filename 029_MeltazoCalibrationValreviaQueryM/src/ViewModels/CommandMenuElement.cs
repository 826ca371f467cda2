namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System.Windows.Input;
    using Infrastructure.Interfaces;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// A menu item which references a plugin command.
    /// </summary>
    public class CommandMenuElement
    {
        /// <summary>
        /// The command referenced by this menu item.
        /// </summary>
        private readonly IApplicationCommand m_command;

        /// <summary>
        /// Initializes a new instance of the CommandMenuElement class.
        /// </summary>
        /// <param name="command">The command referenced by this menu item.</param>
        /// <param name="arguments">The arguments for the command to invoke.</param>
        public CommandMenuElement(IApplicationCommand command, IPluginArguments arguments)
        {
            // Only the command is checked; a null arguments object is captured and passed on
            // unchanged.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(command, "command");
            m_command = command;
            // The arguments are captured when the element is built, so every invocation passes
            // that same instance.
            this.Invoke = new DelegateCommand(() => { m_command.Invoke(arguments); });
        }

        /// <summary>
        /// Gets or sets the command to invoke when the item is selected.
        /// </summary>
        public ICommand Invoke { get; set; }

        /// <summary>
        /// Gets a reference to the command this class stores.
        /// </summary>
        public IApplicationCommand Command
        {
            get { return m_command; }
        }
    }
}
