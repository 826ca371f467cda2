#region using
using Microsoft.Practices.Prism.Commands;
using System.Windows.Input;
#endregion

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Tag data for the tag view model
    /// </summary>
    public class TagData
    {
        /// <summary>
        /// tag name
        /// </summary>
        private string m_name;
        /// <summary>
        /// remvoe command
        /// </summary>
        private DelegateCommand<object> m_removeTagCommand;

        /// <summary>
        /// constructor
        /// </summary>
        public TagData()
        {

        }

        /// <summary>
        /// Constructor with the tag name
        /// </summary>
        /// <param name="tagName">Name of the tag</param>
        public TagData(string tagName)
        {
            // No check is made here, so null or empty names are stored as given.
            m_name = tagName;
        }
        
        /// <summary>
        /// Name of the tag
        /// </summary>
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Remove command for removing the tags
        /// </summary>
        public ICommand RemoveCommand
        {
            get
            {
                return m_removeTagCommand;
            }
            set
            {
                // The cast throws InvalidCastException for any ICommand that is not a
                // DelegateCommand<object>; null is accepted and stored.
                m_removeTagCommand = (DelegateCommand<object>)value;
            }
        }
    }
}
