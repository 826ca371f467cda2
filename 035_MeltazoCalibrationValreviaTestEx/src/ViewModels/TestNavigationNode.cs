using System.Collections.ObjectModel;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Tree node for a test entry; the keys and kind are plain strings the node only stores, and
    /// only Name raises change notification.
    /// </summary>
    public class TestNavigationNode : TreeViewItemModel, ISelectableItem
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestNavigationNode"/> class.
        /// </summary>
        public TestNavigationNode()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TestNavigationNode"/> class.
        /// </summary>
        /// <param name="children">The children.</param>
        public TestNavigationNode(TestNavigationNode[] children)
        {
            // Copies the given nodes into a new collection, so later changes to the array do not
            // reach the tree; a null array throws here.
            this.Children = new ObservableCollection<TreeViewItemModel>(children);
        }

        /// <summary>
        /// Gets or sets the data key.
        /// </summary>
        /// <value>The data key.</value>
        public string DataKey { get; set; }

        /// <summary>
        /// Gets or sets the error key.
        /// </summary>
        /// <value>The error key.</value>
        public string ErrorKey { get; set; }

        /// <summary>
        /// Gets or sets the kind.
        /// </summary>
        /// <value>The kind.</value>
        public string Kind { get; set; }

        private string m_name;
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return this.m_name; }
            // Raises the change notice even when the value is unchanged, unlike IsExpanded and
            // IsSelected in the base class.
            set
            {
                m_name = value;
                this.OnPropertyChanged(() => this.Name);
            }
        }

        /// <summary>
        /// Gets or sets the status message.
        /// </summary>
        /// <value>The status message.</value>
        public string StatusMessage { get; set; }
    }
}
