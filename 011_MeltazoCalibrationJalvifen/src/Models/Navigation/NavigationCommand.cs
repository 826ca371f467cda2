/*
 * Immutable description of one navigation entry: the command to run, a name, a display name, a
 * sort index and a state string, all set once in the constructor.
 */
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.Models.Navigation
{
    public class NavigationCommand
    {
        public ICommand Command { get; }
        public string Name { get; }
        public string DisplayName { get; }
        /// <summary>
        /// XM60NavigationHelper sorts its entries by this value, so a lower index places an entry
        /// earlier.
        /// </summary>
        public int Index { get; }
        public string State { get; }

        public NavigationCommand(ICommand command, string name, string displayName, int index, string state)
        {
            Guard.ArgumentNotNull(command);
            Guard.ArgumentNotNull(name);
            Guard.ArgumentNotNull(displayName);
            Guard.ArgumentNotNull(index);
            Guard.ArgumentNotNull(state);

            Command = command;
            Name = name;
            DisplayName = displayName;
            Index = index;
            State = state;
        }
    }
}
