using System.Collections.ObjectModel;
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// Implementation of the base methods and properties of a TreeViewItem view model.
    /// </summary>
    public class TreeViewItemModel : BindableBase
    {
        /// <summary>
        /// A single dummy child node used for lazy loading.
        /// </summary>
        private static readonly TreeViewItemModel DummyChild = new TreeViewItemModel();

        /// <summary>
        /// Fixed at construction; only the protected constructor sets it, so nodes built with the
        /// public constructor have no parent and never expand upwards.
        /// </summary>
        private readonly TreeViewItemModel m_parent;

        /// <summary>
        /// Stays null for nodes built with the public constructor; HasDummyChild treats that as not
        /// yet loaded.
        /// </summary>
        private ObservableCollection<TreeViewItemModel> m_children;

        private bool m_isExpanded;
        private bool m_isSelected;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeViewItemModel"/> class.
        /// </summary>
        public TreeViewItemModel()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeViewItemModel"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="lazyLoadChildren">if set to <c>true</c> [lazy load children].</param>
        protected TreeViewItemModel(TreeViewItemModel parent, bool lazyLoadChildren)
        {
            this.m_parent = parent;

            this.m_children = new ObservableCollection<TreeViewItemModel>();

            if (lazyLoadChildren)
            {
                // The shared static placeholder makes the node show an expander before its real
                // children are loaded; loading code must remove it.
                this.m_children.Add(DummyChild);
            }
        }

        /// <summary>
        /// Gets or sets the children.
        /// </summary>
        /// <value>The children.</value>
        public ObservableCollection<TreeViewItemModel> Children
        {
            get
            {
                return this.m_children;
            }

            protected set
            {
                this.m_children = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance has dummy child.
        /// </summary>
        /// <value><c>true</c> if this instance has dummy child; otherwise, <c>false</c>.</value>
        public bool HasDummyChild
        {
            get
            {
                // A null collection also counts as unloaded, so callers must fill Children before
                // reading items from it.
                return this.Children == null || (this.Children.Count == 1 && this.Children[0] == DummyChild);
            }
        }

        /// <summary>
        /// Gets or sets the icon path.
        /// </summary>
        /// <value>The icon path.</value>
        public string IconPath { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is expanded.
        /// </summary>
        /// <value><c>true</c> if this instance is expanded; otherwise, <c>false</c>.</value>
        public bool IsExpanded
        {
            get { return this.m_isExpanded; }
            set
            {
                // Notifies only on an actual change so bindings do not loop.
                if (value != this.m_isExpanded)
                {
                    this.m_isExpanded = value;
                    this.OnPropertyChanged("IsExpanded");
                }

                // Expand all the way up to the root.
                if (this.m_isExpanded && this.m_parent != null)
                {
                    // Runs even when the value was already true, so expanding a child always
                    // forces every ancestor open, up to the root.
                    this.m_parent.IsExpanded = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is selected.
        /// </summary>
        /// <value><c>true</c> if this instance is selected; otherwise, <c>false</c>.</value>
        public bool IsSelected
        {
            get { return this.m_isSelected; }
            set
            {
                if (value != this.m_isSelected)
                {
                    this.m_isSelected = value;
                    this.OnPropertyChanged("IsSelected");
                }
            }
        }

        /// <summary>
        /// Gets or sets the level.
        /// </summary>
        /// <value>
        /// The level.
        /// </value>
        public int Level { get; set; }
    }
}
