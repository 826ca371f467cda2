namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using Infrastructure.Entities;
    using Infrastructure.Library.Events;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity.Utility;
    using Model;
    using Model.Constants;
    using Model.Interface;
    using Model.Library;

    /// <summary>
    /// Test Explorer ViewModel.
    /// </summary>
    public class TestExplorerViewModel : INotifyPropertyChanged
    {
        private readonly IStringService m_stringService;
        /// <summary>
        /// While set, selection changes do not notify listeners. Used for selections made from code
        /// and for renames after a settings change.
        /// </summary>
        private volatile bool m_silentMode;
        private ITestDocument m_test;
        private Collection<TestNavigationNode> m_treeNodes;

        /// <summary>
        /// Holds the property changed event.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        /// <summary>
        /// Holds the property changed event for channel.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChangedForChannel = delegate { };

        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerViewModel"/> class.
        /// </summary>
        /// <param name="test">The selected test</param>
        /// <param name="eventAggregator">Composite Event system.</param>
        /// <param name="stringService">The string resource service</param>
        public TestExplorerViewModel(
            ITestDocument test,
            IEventAggregator eventAggregator,
            IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(test.Channels, "test.Channels");
            Guard.ArgumentNotNull(stringService, "stringService");
         
            m_stringService = stringService;
            m_test = test;
            List<TestNavigationNode> linearNodes = new List<TestNavigationNode>();

            foreach (KeyValuePair<string, ChannelInfo> ch in test.Channels)
            {
                // only add measurement channel style channels here.
                // we will treat environment channels appropriately further on.
                if (ChannelLibrary.IsEnvironmentalChannel(ch.Value) == false)
                {
                    // The icon file name comes from the channel kind.
                    string imgPath = "../Images/" + ch.Value.Kind + ".png";
                    var channelNode = new TestNavigationNode()
                    {
                        Name = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(ch.Value.DisplayName),
                        DataKey = ch.Value.Name,
                        IconPath = imgPath
                    };

                    channelNode.PropertyChanged += this.NavNode_PropertyChanged;
                    channelNode.Level = 1;
                    linearNodes.Add(channelNode);
                }
            }

            List<TestNavigationNode> children = new List<TestNavigationNode>();

            // Build Info Tab.
            var infoNode = new TestNavigationNode()
            {
                Name = m_stringService.GetString("LblTestInfo"),
                DataKey = Properties.Resources.TreeViewInformationNode,
                Level = 0,
                IconPath = Properties.Resources.InfoIconKey,
            };
            infoNode.PropertyChanged += NavNode_PropertyChanged;
            children.Add(infoNode);

            // Build Measurements node.
            string strMeas = m_stringService.GetString("LblMeasurements");
            var measureTreeNode = new TestNavigationNode(linearNodes.ToArray())
            {
                Name = strMeas,
                DataKey = Properties.Resources.TreeViewMeasurementNode,
                Level = 0,
                IconPath = Properties.Resources.MeasurementsIconKey
            };

            measureTreeNode.PropertyChanged += NavNode_PropertyChanged;
            children.Add(measureTreeNode);

            // The top level is ordered measurements, then information, then environment. The
            // children list built above is not used afterwards.
            List<TestNavigationNode> rootUniqeNodes = new List<TestNavigationNode>();
            
            rootUniqeNodes.Add(measureTreeNode);
            rootUniqeNodes.Add(infoNode);

            List<TestNavigationNode> environmentChannels = new List<TestNavigationNode>();
            this.AddEnviChannelNode(test, rootUniqeNodes, environmentChannels);

            m_treeNodes = new Collection<TestNavigationNode>(rootUniqeNodes);

            // Notify of settings changes
            if (eventAggregator != null)
            {
                // Subscribes only when an event aggregator is supplied; null is allowed here,
                // unlike the other arguments.
                eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(this.SettingsChanged);
            }
        }

        /// <summary>
        /// Gets or sets the FirstGeneration.
        /// </summary>
        public Collection<TestNavigationNode> FirstGeneration
        {
            get
            {
                return m_treeNodes;
            }

            set
            {
                m_treeNodes = value;
                this.PropertyChangedForChannel(this, new PropertyChangedEventArgs("FirstGeneration"));
            }
        }

        /// <summary>
        /// Gets or sets the Root test
        /// </summary>
        public TestNavigationNode TestRoot
        {
            get;
            set;
        }

        /// <summary>
        /// Retrieves all the nodes in tree.
        /// </summary>
        /// <param name="root">Root tree node.</param>
        /// <param name="children">List of children nodes</param>
        public void GetAllChildren(TreeViewItemModel root, List<TreeViewItemModel> children)
        {
            Guard.ArgumentNotNull(root, "root");
            Guard.ArgumentNotNull(children, "children");

            // Recurses depth first and appends every descendant to the list in that order.
            if (root != null && root.Children != null)
            {
                foreach (var node in root.Children)
                {
                    children.Add(node);
                    GetAllChildren(node, children);
                }
            }
        }

        /// <summary>
        /// Selects navigation menu item based on given name
        /// </summary>
        /// <param name="nodeName">k key to identify the node</param>
        public void SelectNode(string nodeName)
        {
            // Clears every selection first, so if no node matches the key, nothing ends up
            // selected.
            var allNodes = ResetAllNodes();

            foreach (var node in allNodes)
            {
                var tnNode = node as TestNavigationNode;
                if (tnNode != null && tnNode.DataKey == nodeName)
                {
                    tnNode.IsSelected = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Select with silent mode on
        /// </summary>
        /// <param name="nodeName">name if node</param>
        public void SelectNodeSilent(string nodeName)
        {
            // The flag is cleared again only when the loop finishes normally. An exception thrown
            // while setting IsSelected would leave the view model silent.
            m_silentMode = true;

            var allNodes = ResetAllNodes();
            foreach (var node in allNodes)
            {
                var tnNode = node as TestNavigationNode;
                if (tnNode != null && tnNode.DataKey == nodeName)
                {
                    tnNode.IsSelected = true;
                    break;
                }
            }
            
            m_silentMode = false;
        }

        /// <summary>
        /// Adds an environment node to a group of environment nodes.
        /// </summary>
        /// <param name="envChannels">Collection of nodes to use.</param>
        /// <param name="ch">The channel to add.</param>
        /// <param name="errorMsg">error msg when stat not normal.</param>
        /// <param name="iconkey">The error image key.</param>
        /// <param name="envIcon">Icon for the environment</param>
        private void AddEnvironmentalNode(List<TestNavigationNode> envChannels, KeyValuePair<string, ChannelInfo> ch, string errorMsg, string iconkey, string envIcon)
        {
            var measureChannelNode = new TestNavigationNode()
            {
                Name = m_stringService.GetString(ch.Value.DisplayName),
                Kind = "Env",
                DataKey = ch.Value.Name,
                IconPath = envIcon,
                StatusMessage = errorMsg,
                ErrorKey = iconkey
            };
            measureChannelNode.PropertyChanged += NavNode_PropertyChanged;
            measureChannelNode.Level = 1;

            // Add the measureChannelNode
            envChannels.Add(measureChannelNode);
        }

        /// <summary>
        /// Get notified when selction is changed.
        /// </summary>
        /// <param name="sender">The Sender.</param>
        /// <param name="e">The Event Arguments.</param>
        private void NavNode_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var node = sender as TestNavigationNode;
            // Handles only nodes that become selected. Deselecting other nodes raises further
            // change events, and those are skipped here.
            if (node != null && node.IsSelected == true)
            {
                var allNodes = new List<TreeViewItemModel>();

                // Resets All Nodes.
                foreach (var addnode in m_treeNodes)
                {
                    allNodes.Add(addnode);
                    this.GetAllChildren(addnode, allNodes);
                }
                
                foreach (var allnode in allNodes)
                {
                    var tnNode = allnode as TestNavigationNode;
                    if (tnNode != null)
                    {
                        // Other nodes are matched by display name, not DataKey, so a node that
                        // shares the selected node's name keeps its selection.
                        if (tnNode.Name != node.Name)
                        { 
                            tnNode.IsSelected = false;
                        }
                    }
                }

                if (m_silentMode == false)
                {
                    // The node is passed as the sender and its DataKey is used as the property
                    // name, so listeners can route by key.
                    this.PropertyChanged(node, new PropertyChangedEventArgs(node.DataKey));
                }
            }
        }

        /// <summary>
        /// Resets the node selection
        /// </summary>
        /// <returns>All nodes</returns>
        private List<TreeViewItemModel> ResetAllNodes()
        {
            var allNodes = new List<TreeViewItemModel>();

            // Resets All Nodes.
            foreach (var addnode in m_treeNodes)
            {
                allNodes.Add(addnode);
                this.GetAllChildren(addnode, allNodes);
            }

            foreach (var allnode in allNodes)
            {
                var tnNode = allnode as TestNavigationNode;
                if (tnNode != null)
                {
                    tnNode.IsSelected = false;
                }
            }

            return allNodes;
        }

        /// <summary>
        /// When the settings for decoding of the angular measurements change then this method will be called
        /// </summary>
        /// <param name="obj">Settings Model Payload.</param>
        private void SettingsChanged(SettingsModelPayload obj)
        {
            m_silentMode = true;
            for (int i = 0; i < m_treeNodes.Count; i++)
            {
                if (m_treeNodes[i].DataKey == Properties.Resources.TreeViewMeasurementNode)
                {
                    for (int j = 0; j < m_treeNodes[i].Children.Count; j++)
                    {
                        var measureNode = m_treeNodes[i].Children[j] as TestNavigationNode;
                        // The channel's original DisplayName is decoded, not the current display name.
                        foreach (KeyValuePair<string, ChannelInfo> ch in m_test.Channels)
                        {
                            if (ch.Value.Name == measureNode.DataKey)
                            {
                                measureNode.Name = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(ch.Value.DisplayName);
                                break;
                            }
                        }
                    }
                }
            }

            m_silentMode = false;
        }

        /// <summary>
        /// Add environment channel nodes
        /// </summary>
        /// <param name="test">test to scan for environment channels.</param>
        /// <param name="list">list of nodes</param>
        /// <param name="envChannels">The child environment channels</param>
        private void AddEnviChannelNode(ITestDocument test, List<TestNavigationNode> list, List<TestNavigationNode> envChannels)
        {
            // Add environment channels if any.
            foreach (KeyValuePair<string, ChannelInfo> ch in test.Channels)
            {
                if (ChannelLibrary.IsEnvironmentalChannel(ch.Value))
                {
                    // validate with current conditions
                    var error = string.Empty;
                    // The validation result chooses the error or warning icon. Any other result
                    // leaves the icon key empty, so no status icon is shown.
                    ChannelValidationCode validationResult = ChannelValidator.ValidateChannel(test, ch.Key, out error);

                    // lets find out which image to use for the child, if any..
                    // For example material temperature and environment
                    string iconkey = string.Empty;
                    switch (validationResult)
                    {
                        case ChannelValidationCode.Error:
                            iconkey = Properties.Resources.ErrorIconKey;
                            break;

                        case ChannelValidationCode.Warning:
                            iconkey = Properties.Resources.WarningIconKey;
                            break;
                    }

                    string imgPath = "../Images/" + ch.Key + ".png";

                    // Material temperature channels other than MaterialTemperature1 get no node of
                    // their own. That single channel stands for the whole group under one shared
                    // icon.
                    if (ch.Key.StartsWith("MaterialTemperature", System.StringComparison.OrdinalIgnoreCase) == false)
                    {
                        this.AddEnvironmentalNode(envChannels, ch, error, iconkey, imgPath);
                    }
                    else if (ch.Key == "MaterialTemperature1")
                    {
                        // This is a special case in that for the moment we only validate against T1.
                        // So we only add that to the list. Also the icon is a mixture of the images
                        // that belong to T1-T4. We need to have a special one for blend.
                        imgPath = Properties.Resources.MTIconKey;
                        // This changes the DisplayName stored on the test's channel object itself,
                        // not just the label of the node.
                        ch.Value.DisplayName = "MaterialTemperature";
                        this.AddEnvironmentalNode(envChannels, ch, error, iconkey, imgPath);
                    }
                }
            }

            // No environment node is added when the test has no environment channels.
            if (envChannels.Count > 0)
            {
                // Add and environment node to add them all to.
                var envTreeNode = new TestNavigationNode(envChannels.ToArray())
                {
                    Name = m_stringService.GetString("LblEnvironmentConditions"),
                    DataKey = Properties.Resources.TreeViewEnvironmentNode,
                    Level = 0,
                    IconPath = Properties.Resources.EnvironmentIconKey
                };

                envTreeNode.PropertyChanged += NavNode_PropertyChanged;
                list.Add(envTreeNode);
            }
        }
    }
}
