/*
 * Hosts the GEC wizard as a toolbox service form that builds its pages by reflection, keys them by
 * integer, and steps through the visible ones with a tree and a Back/Next bar. Page visibility
 * depends on condition variables read from the controller and passed to each page's IsVisible
 * check, so RefreshConditionVariables must run before SetVisibleContent. Opening from the
 * toolstrip checks controller requirements, asks for a mode, applies default config and disables
 * software limits. The Close button, Next on the last page and form closing each reactivate the
 * limits and hide the form. Public static fields hold the shared machine operation object, CAA
 * data, mode flags and the file location that the static path and file prompts use.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Windows.Forms;

using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Support.Wizzard;
using Vallerix.Cmm.Support.Toolbox.Chart;
using Vallerix.Cmm.Support.Toolbox.PropertyViewer;
using Vallerix.Diagnostics;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAAWizzard : ServiceUI
    {
        #region Fields

        #endregion Fields

        #region Constants 

        private const string helpFile = "Vallerix.Cmm.Support.Help.chm";

        #endregion Constants 

        #region Constructor

        /// <summary>
        /// Event handlers are attached before InitializeComponent, then the shared CmmOp is bound
        /// to this instance's controller and the inherited toolstrip button and menu items are
        /// styled with the service name.
        /// </summary>
        public CAAWizzard()
        {
            Load += Wizzard_Load;
            LocationChanged += Wizzard_LocationChanged;
            SizeChanged += Wizzard_SizeChanged;
            FormClosing += Wizzard_FormClosing;

            InitializeComponent();
            // TalkCmc is a property and cannot be passed by ref, so it is copied into a local
            // first; CmmOp is static, so every instance rebinds the same object, and
            // Service_OnLoad repeats the binding.
            Cmc talkCmc = TalkCmc;
            CmmOp.SetCmc(ref talkCmc); 

            //ToolstripService
            tsb.Image = global::Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Toolbox_CAA;
            tsb.ImageTransparentColor = Color.Silver;
            tsb.Name = "tsbCAA";
            tsb.Size = new Size(23, 22);
            tsb.ToolTipText = Service_Name;
            //ToolstripServiceMenuItem
            tsmi.Image = global::Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Toolbox_CAA;
            tsmi.ImageTransparentColor = Color.Silver;
            tsmi.Name = "tsmiCAA";
            tsmi.ShortcutKeyDisplayString = "";
            tsmi.Size = new Size(157, 22);
            tsmi.Text = Service_Name;
            //ToolstripServiceSettingsMenuItem
            tsmiSettings.Name = "tsmiSettingsCAA";
            tsmiSettings.Size = new Size(150, 22);
            tsmiSettings.Text = Service_Name + " ...";

            //Register event handler
            wTree.NodeSelected += wTree_NodeSelected;
            wNavigationBar.GoNext += wNavigationBar_GoNext;
            wNavigationBar.GoBack += wNavigationBar_GoBack;
            wNavigationBar.CloseClick +=wNavigationBar_CloseClick;
            wPanelContent.ControlAdded += wPanelContent_ControlAdded;
        }

        #endregion Constructor

        /// <summary>
        /// Assembly name and version are read once at type initialisation; source serves as a
        /// message box caption and version is passed to every trace entry here.
        /// </summary>
        public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Base for trace event ids: page created is baseId + 1, page creation failure is + 2,
        /// firmware not running is + 29.
        /// </summary>
        public static int baseId = 10000;

        #region Properties

        public static string SystemNumberDecimalSeparator = ".";

        public static CmmOperation CmmOp = new CmmOperation();
        public static CAAData CaaData = new CAAData(3);
        /// <summary>
        /// Chosen in SelectWizardMode and read by AskForCAAFile to switch the file filter between
        /// .pmc and .dat.
        /// </summary>
        public static bool WPCbasedCAA_Selected = false;
        /// <summary>
        /// Set to the dialog's ShowActiveGEC choice in SelectWizardMode; left unchanged when the
        /// controller offers no ACTIVE_FULL mode.
        /// </summary>
        public static bool CAA_AutoUpload = false;
        public static bool CaaHA_Unlocked = false;

        /// <summary>
        /// Captured from settings when the type is initialised and refreshed each time controller
        /// communication opens, so it can lag behind the live setting after AskForCAAPath changes
        /// it.
        /// </summary>
        public static string CAAFilePath_Loaded = ServiceSettings.Default.CAAFilePath;

        #endregion Properties

        #region Methods

        /// <summary>
        /// Returns false when the controller cannot run GEC or the user declines homing; with
        /// showMessages false no dialog is shown and an unhomed machine still yields true.
        /// </summary>
        bool CAARequirementsOK(bool showMessages)
        {
            List<CAARequirements> CheckRes = TalkCmc.Options.CAA.CheckRequirements;

            if(CheckRes.Count > 0)
            {
                for (int i = 0; i < CheckRes.Count; i++)
                {
                    // Only an incompatible controller type fails on its own; the firmware-upgrade
                    // entry is a warning, and the DPRAM or Ethernet entries fail only when the
                    // firmware-upgrade entry is also listed, e.g. DPRAM alone passes while
                    // firmware-upgrade plus DPRAM fails.
                    switch (CheckRes[i])
                    {
                        case CAARequirements.REQUIRES_COMPATIBLE_CONTROLLER_TYPE:
                            if (showMessages)
                                MessageBox.Show("Controller type does not support GEC!", "Warning");
                            return false;
                        
                        case CAARequirements.REQUIRES_CONTROLLER_FIRMWARE_UPGRADE_FOR_CONTROLLERBASED_CAA:
                            if (showMessages)
                                MessageBox.Show("Consider controller firmware upgrade to be able to use GEC in the controller." + Environment.NewLine + "Currently only host PC based GEC is possible.", "Warning");

                            break;
                        case CAARequirements.REQUIRES_DPRAM_BUFFERS_ENABLED:
                            if (CheckRes.Contains(CAARequirements.REQUIRES_CONTROLLER_FIRMWARE_UPGRADE_FOR_CONTROLLERBASED_CAA))
                            {
                                if (showMessages)
                                    MessageBox.Show("GEC cannot be used on this controller because\nthe fast DPRAM buffers (P314) are not enabled!\n\nPlease also check whether your measurement software\nsupports the fast move and point buffers!", "Error");
                                return false;
                            }

                            break;
                        case CAARequirements.REQUIRES_CONNECTION_TYPE_ETHERNET:
                            if (CheckRes.Contains(CAARequirements.REQUIRES_CONTROLLER_FIRMWARE_UPGRADE_FOR_CONTROLLERBASED_CAA))
                            {
                                if (showMessages)
                                    MessageBox.Show("GEC cannot be used on this controller because\nthe fast DPRAM buffers (P314) are not enabled!\n\nPlease also check whether your measurement software\nsupports the fast move and point buffers!", "Error");
                                return false;
                            }

                            break;
                    }
                }
            }

            // check homed state of controller; this driver has no NCDPC (DPRAM card) link, so every connection is checked
            if (true)
            {
                // LAN connection
                bool inited = false;
                bool driveActive = false;
                bool ready = false;
                bool moving = false;
                bool axisLogError = false;
                bool doorOpen = false;
                bool machineHomed = false;
                bool machineHomeError = false;
                CmcModes Mode = CmcModes.Emergency;
                CmcPhases MachinePhase = CmcPhases.InitProg;
                double posX = 0.0;
                double posY = 0.0;
                double posZ = 0.0;
                double velocityX = 0.0;
                double velocityY = 0.0;
                double velocityZ = 0.0;
                double accelerationX = 0.0;
                double accelerationY = 0.0;
                double accelerationZ = 0.0;

                // GetStatus fills every ref local; only machineHomed is read afterwards.
                TalkCmc.GetStatus(ref driveActive, ref inited, ref ready, ref moving, ref machineHomeError, ref machineHomed, ref doorOpen, ref axisLogError, ref Mode, ref MachinePhase, ref posX, ref posY,
                    ref posZ, ref velocityX, ref velocityY, ref velocityZ, ref accelerationX, ref accelerationY, ref accelerationZ);

                if (machineHomed == false)
                {
                    if (showMessages)
                    {
                        DialogResult dlgRes = DotNetPerls.BetterDialog.ShowDialog("Warning", "Machine is not homed!", "Before using the GEC Wizard the CMM has to be homed.", "Home", "Cancel", null);

                        // Choosing Home only switches the controller into home mode, and the
                        // method goes on to return true without waiting for homing to finish; any
                        // other button aborts.
                        if (dlgRes == System.Windows.Forms.DialogResult.OK)
                        {
                            TalkCmc.Mode = CmcModes.Home;
                        }
                        else
                            return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Reads the directory ACL, keeps rules whose SID is one of the current user's groups, and
        /// returns true on the first Allow rule whose rights contain every requested bit, e.g.
        /// Write matches a FullControl rule because FullControl includes the Write bits. Empty
        /// paths, a missing directory or any exception while reading the ACL give false.
        /// </summary>
        public static bool DirectoryHasPermission(string DirectoryPath, FileSystemRights AccessRight)
        {
            if (string.IsNullOrEmpty(DirectoryPath)) return false;

            try
            {
                var acl = Directory.GetAccessControl(DirectoryPath);
                var rules = acl.GetAccessRules(true, true, typeof(SecurityIdentifier));
                var currentuser = WindowsIdentity.GetCurrent();

                foreach (FileSystemAccessRule rule in rules)
                {
                    if (currentuser.Groups.Contains(rule.IdentityReference))
                    {
                        if ((AccessRight & rule.FileSystemRights) == AccessRight)
                        {
                            if (rule.AccessControlType == AccessControlType.Allow)
                                return true;
                        }
                    }
                }
            }
            catch
            {
            }

            return false;
        }

        /// <summary>
        /// Returns false only when the user cancels the option dialog; each branch reruns page
        /// visibility through the condition-variable handler, whose arguments are ignored.
        /// </summary>
        private bool SelectWizardMode()
        {
            if(TalkCmc.Options.CAA.ModeOptions.Contains(CAAModes.ACTIVE_FULL) == false)
            {
                // no user choice required
                WPCbasedCAA_Selected = false;

                WizzardContent_VisibleConditionVariableValueChanged(this, null, null);

                return true;
            }

            DialogCAAOptionSelection dlgCaaOpSel = new DialogCAAOptionSelection((TalkCmc.Options.CAA.Mode != CAAModes.ACTIVE_BASIC));

            if (dlgCaaOpSel.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                if (dlgCaaOpSel.ShowActiveGEC)
                {
                    // With ShowActiveGEC, the selection follows whether the controller's current
                    // mode is ACTIVE_FULL; otherwise it takes the dialog's UseWpcGEC choice.
                    WPCbasedCAA_Selected = (TalkCmc.Options.CAA.Mode == CAAModes.ACTIVE_FULL);
                }
                else
                {
                    WPCbasedCAA_Selected = dlgCaaOpSel.UseWpcGEC;
                }

                WizzardContent_VisibleConditionVariableValueChanged(this, null, null);

                CAA_AutoUpload = dlgCaaOpSel.ShowActiveGEC;

                return true;
            }
            else
            {
                WizzardContent_VisibleConditionVariableValueChanged(this, null, null);
                return false;
            }
        }

        #endregion Methods

        #region Wizzard

        #region Private members

        /// <summary>
        /// Keys of the currently visible pages in ascending order; pointer indexes into this list,
        /// so Back and Next move by position, not by key value.
        /// </summary>
        private ArrayList wPointers = new ArrayList();
        /// <summary>
        /// Every page created at load, by Key, whether currently visible or not.
        /// </summary>
        private Dictionary<int, IWizzardContent> wContents = new Dictionary<int, IWizzardContent>();
        /// <summary>
        /// Upper-cased condition variable name mapped to the last controller reply with carriage
        /// returns removed; pages decide visibility from this map.
        /// </summary>
        private Dictionary<string, string> wConditionVariables = new Dictionary<string, string>();
        private Dictionary<string, ToolBoxChart> mToolBoxCharts = new Dictionary<string, ToolBoxChart>();

        /// <summary>
        /// Advanced-user flag last given by Service_OnAdvancedUser, passed to each page whenever
        /// visibility is rebuilt.
        /// </summary>
        private bool _usr_flag = false;

        /// <summary>
        /// Index into wPointers of the shown page, or -1 when none is shown.
        /// </summary>
        private int pointer;

        /// <summary>
        /// Help file expected in a Help folder below the application base directory.
        /// </summary>
        private string helpFilePath = AppDomain.CurrentDomain.BaseDirectory + "\\Help\\" + helpFile;

        private IWizzardContent wActual;

        /// <summary>
        /// Last bounds seen in normal window state; these, not maximized bounds, are saved on
        /// closing so the window reopens at its normal size.
        /// </summary>
        private Point pWizzardLocation;
        private Size pWizzardSize;

        #endregion Private members

        #region delegates and event handlers

        /// <summary>
        /// Restores saved placement, then instantiates each type in this assembly whose direct base
        /// class is WizzContent with its parameterless constructor; a type that fails to construct
        /// or whose Key is already taken is traced as a warning and skipped. Types deriving further
        /// from those subclasses are not picked up.
        /// </summary>
        private void Wizzard_Load(object sender, EventArgs e)
        {
            //Default size location & size
            Location = ServiceSettings.Default.Location;
            Size = ServiceSettings.Default.Size;
            WindowState = ServiceSettings.Default.WindowState;

            //Collect all wizard content style user controls
            Assembly asm = null;
            IWizzardContent content = null;
            Type type = null;

            asm = Assembly.GetExecutingAssembly();

            foreach (Type t in asm.GetTypes())
            {
                type = t;
                if (type.BaseType == typeof(Vallerix.Cmm.Support.Wizzard.WizzContent))
                {
                    try
                    {
                        content = (IWizzardContent)Activator.CreateInstance(type);
                        wContents.Add(content.Key, content);
                        wPointers.Add(content.Key);
                        Trace.TraceData(GetType().FullName, version, TraceEventType.Information, baseId + 1, content.Title + " CAA created");
                    }
                    catch (System.Exception ex)
                    {
                        Trace.TraceData(GetType().FullName, version, TraceEventType.Warning, baseId + 2, ex);
                    }
                }
            }

            {
                string[] dependentCV = null;

                // Each page's visibility and exclusive-block events are wired here, and the
                // variable names it depends on are merged after upper-casing, so "axis" and "AXIS"
                // become one entry; a page returning null adds nothing. Controller values are read
                // before the first visibility pass because IsVisible receives this map.
                foreach (WizzContent w in wContents.Values)
                {
                    content = w;
                    //Register event handlers
                    content.VisibleConditionVariableValueChanged += WizzardContent_VisibleConditionVariableValueChanged;
                    content.ExclusiveBlockBegin +=WizzardContent_ExclusiveBlockBegin;
                    content.ExclusiveBlockEnd +=WizzardContent_ExclusiveBlockEnd;
                    //Collect all condition variables referred by content
                    dependentCV = content.GetVisibleConditionVariableNames();
                    if (dependentCV == null) continue;
                    //Fill global list of condition variables
                    string temp = null;

                    foreach (string item in dependentCV)
                    {
                        temp = null;
                        temp = item.ToUpper();
                        if (!wConditionVariables.ContainsKey(temp))
                        {
                            wConditionVariables.Add(temp, "");
                        }
                    }
                }
                //Fill global dictionary with condition variable values
                RefreshConditionVariables();
                // Initial visibility
                SetVisibleContent(_usr_flag);
            }
        }

        private void Wizzard_LocationChanged(object sender, EventArgs e)
        {
            //Store only if window is in normal state
            if (WindowState == FormWindowState.Normal)
            {
                pWizzardLocation = Location;
            }
        }

        private void Wizzard_SizeChanged(object sender, EventArgs e)
        {
            //Store only if window is in normal state
            if (WindowState == FormWindowState.Normal)
            {
                pWizzardSize = Size;
            }
        }

        /// <summary>
        /// Software limits are reactivated on every close; a user close is cancelled and the form
        /// only hidden so its pages survive for the next opening, while other close reasons
        /// proceed. Placement is saved, and SetContent(-1) unloads the current page and empties the
        /// panel.
        /// </summary>
        private void Wizzard_FormClosing(object sender, FormClosingEventArgs e)
        {
            ActivateSoftwareLimits();

            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            //Store dimensions
            ServiceSettings.Default.WindowState = this.WindowState;
            ServiceSettings.Default.Size = pWizzardSize;
            ServiceSettings.Default.Location = pWizzardLocation;
            //Tidy up
            SetContent(-1);
        }

        /// <summary>
        /// Set content according to current advanced user level
        /// </summary>
        /// <param name="key">represents the wizzard content to be shown</param>
        /// <returns>true if content is valid</returns>
        public bool SetContent(int key)
        {
            // The previous page is always unloaded and the panel cleared first, so an unknown key
            // leaves an empty panel, the base title and pointer -1, and the method still returns
            // true.
            if (wActual != null)
            {
                wActual.Unload(false);
            }
            wPanelContent.Controls.Clear();
            Text = Service_Name;
            pointer = -1;
            if (wContents.ContainsKey(key))
            {
               
                // With a zero SoftwareVersion the firmware-running warning is skipped and the page
                // still opens.
                if (TalkCmc.SoftwareVersion != 0)
                {
                    SetControllerState();
                    
                }
                //Get actual wizzard content
                wActual = wContents[key];
                pointer = wPointers.IndexOf(key);
                //Add content to wizzards panel
                wPanelContent.Controls.Add((Control)wActual);
                Text = Service_Name + " - [" + wActual.Title + "]";
                wTree.SetNode(wActual.Key);
            }
            // Back is enabled past the first visible page, and the last one turns Next into
            // Finish; e.g. with wPointers [10, 20, 30] and key 30, pointer is 2, Back is on and
            // Finish is true. With pointer -1, Finish is false unless no page is visible.
            wNavigationBar.cmdBack.Enabled = false;
            if (pointer > 0)
            {
                wNavigationBar.cmdBack.Enabled = true;
            }
            if (pointer < wPointers.Count - 1)
            {
                wNavigationBar.Finish = false;
            }
            else
            {
                wNavigationBar.Finish =  true;
            }

            return true;
        }

        /// <summary>
        /// Only warns and traces when the firmware application is not running; the result is always
        /// true, so the page opens either way.
        /// </summary>
        private bool SetControllerState()
        {
            if (TalkCmc.SoftwareRunning == false)
            {
                MessageBox.Show("The controller firmware application is not running", source, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                Trace.TraceData(GetType().FullName, version, TraceEventType.Warning, baseId + 29, "The controller firmware application is not running");
            }
            
            return true;
        }


        /// <summary>
        /// Every control placed in the content panel, that is each page, is stretched to fill it.
        /// </summary>
        void wPanelContent_ControlAdded(object sender, ControlEventArgs e)
        {
            e.Control.Dock = DockStyle.Fill;
        }

        /// <summary>
        /// Close unloads with true, where Next on the last page and SetContent pass false, then
        /// reactivates software limits and hides the form without closing it.
        /// </summary>
        private void wNavigationBar_CloseClick()
        {
            if (wActual != null)
            {
                wActual.Unload(true);
            }

            ActivateSoftwareLimits();
            Hide();
        }

        /// <summary>
        /// Back is only enabled when pointer &gt; 0, so pointer - 1 is a valid index; SetContent
        /// updates pointer before the tree node is selected from it.
        /// </summary>
        private void wNavigationBar_GoBack()
        {
            //Go back to previous page
            SetContent((int)wPointers[pointer - 1]);
            wTree.SetNode((int)wPointers[pointer]);
        }

        /// <summary>
        /// Next on the last visible page acts as Finish: it unloads the page, reactivates software
        /// limits and hides the form instead of moving on.
        /// </summary>
        private void wNavigationBar_GoNext()
        {
            //Check for last continue was pressed on last content 
            if (pointer + 1 > wPointers.Count - 1)
            {
                if (wActual != null)
                {
                    wActual.Unload(false);
                }
                ActivateSoftwareLimits();
                Hide();
                return;
            }
            //Set next content
            SetContent((int)wPointers[pointer + 1]);
            wTree.SetNode((int)wPointers[pointer]);
        }

        /// <summary>
        /// Tree node keys are the page keys as strings; a non-numeric key makes Convert.ToInt32
        /// throw a FormatException.
        /// </summary>
        private void wTree_NodeSelected(string key)
        {
            SetContent(Convert.ToInt32(key));
        }

        /// <summary>
        /// Rebuilds the visible list from scratch: pages whose IsVisible accepts the current values
        /// are added to wPointers and the tree, the others are removed from the tree, and every
        /// page gets the advanced-user flag. Sorting makes page order follow key order, and
        /// pointer, kept as an index, reselects the node at the same position in the new list.
        /// </summary>
        private void SetVisibleContent(bool usr_flag)
        {
            wPointers.Clear();

            foreach (IWizzardContent content in wContents.Values)
            {
                if (content.IsVisible(wConditionVariables))
                {
                    wPointers.Add(content.Key);
                    wTree.AddNode(content.Key, content.Title);
                }
                else
                {
                    wTree.RemoveNode(content.Key);
                }
                content.Service_AdvancedUser(usr_flag);
            }
            wPointers.Sort();
            if (pointer >= 0 && pointer < wPointers.Count)
            {
                wTree.SetNode((int)wPointers[pointer]);
            }
            if (pointer < wPointers.Count - 1)
            {
                wNavigationBar.Finish = false;
            }
            else
            {
                wNavigationBar.Finish = true;
            }
        }


        /// <summary>
        /// Sends each condition variable name to the controller and stores the reply without
        /// carriage returns, e.g. "1\r" is stored as "1". Replies are gathered in a second
        /// dictionary so that wConditionVariables is not changed while its Keys are being
        /// enumerated.
        /// </summary>
        private void RefreshConditionVariables()
        {
            Dictionary<string, string> localVars = new Dictionary<string, string>();
            string temp = null;
            foreach (string item in wConditionVariables.Keys)
            {

                temp = TalkCmc.Controller.Send(item);
                temp = temp.Replace("\r", "");
                localVars.Add(item, temp);

            }

            foreach (string item in localVars.Keys)
            {

                wConditionVariables[item] = localVars[item];

            }
        }

        /// <summary>
        /// Arguments are ignored; any change, or a call with nulls from SelectWizardMode, rebuilds
        /// visibility with the stored advanced-user flag without rereading controller values.
        /// </summary>
        private void WizzardContent_VisibleConditionVariableValueChanged(object sender, string variable, string value)
        {
            //One or more ConditionVariables change content visibility
            SetVisibleContent(_usr_flag);
        }

        /// <summary>
        /// While a page runs an exclusive block, the event is forwarded to the service host and the
        /// tree and navigation bar are disabled so the user cannot switch pages; Refresh repaints
        /// the disabled controls immediately.
        /// </summary>
        void WizzardContent_ExclusiveBlockBegin(object sender, ref EventArgs e)
        {
            Dispatch_ExclusiveBlockBegin(this, ref e);
            wNavigationBar.Enabled = false;
            wTree.Enabled = false;
            Refresh();
        }

        /// <summary>
        /// Reverses the block-begin handling: forwards the end event and re-enables page
        /// navigation.
        /// </summary>
        void WizzardContent_ExclusiveBlockEnd(object sender, ref EventArgs e)
        {
            Dispatch_ExclusiveBlockEnd(this, ref e);
            wNavigationBar.Enabled = true;
            wTree.Enabled = true;
            Refresh();
        }
        #endregion delegates and event handlers

        #endregion Wizzard

        #region Service (Override)

        /// <summary>
        /// Brings up the running property viewer service, restoring it if minimized, and points it
        /// at ServiceSettings.Default so the wizard's settings are edited there.
        /// </summary>
        protected override void Service_TsmiSettingsOnClick(object sender, EventArgs e)
        {
            ToolBoxPropertyViewer propertyViewer = null;
            propertyViewer = (ToolBoxPropertyViewer)Service_GetRunningService(typeof(ToolBoxPropertyViewer));
            propertyViewer.Show();
            if (propertyViewer.WindowState == FormWindowState.Minimized)
            {
                propertyViewer.WindowState = FormWindowState.Normal;
            }
            propertyViewer.SelectedObject = ServiceSettings.Default;
        }

        /// <summary>
        /// Returns the service's name
        /// </summary>
        public override string Service_Name
        {
            get { return "GEC Wizard"; }
        }

        /// <summary>
        /// Each dispatch tick is forwarded only to the page currently shown.
        /// </summary>
        public override void Service_OnDispatchThread()
        {
            if (wActual != null)
            {
                wActual.Dispatch_Thread();
            }
        }

        /// <summary>
        /// An already visible wizard is left as is; failed requirements or a cancelled mode dialog
        /// stop before any controller change; only then is default config applied, software limits
        /// turned off, the base click handling run and the path setup page shown first.
        /// </summary>
        protected override void Service_TsmiOnClick(object sender, EventArgs e)
        {
            if (Visible)
                return;

            if (!CAARequirementsOK(true))
            {
                Hide();
                return;
            }
            
            // Mode Selection if required
            if (!SelectWizardMode())
                return;

            // apply config changes to host if required
            Cmc talkCmc = TalkCmc;
            // TalkCmc is copied into a local because a property cannot be passed by ref.
            CAAData.UpdateToDefaultConfig(CaaData, ref talkCmc);
            
            DeactivateSoftwareLimits();

            base.Service_TsmiOnClick(sender, e);

            SetContent(CAAPathSetup.ClassKey);
        }

        protected override void Service_OnLoad()
        {
            // TalkCmc is handed in after construction, so CmmOp is bound again here.
            Cmc talkCmc = TalkCmc;
            CmmOp.SetCmc(ref talkCmc);
            // Requirements, condition values and toolstrip visibility are refreshed each time
            // communication opens.
            TalkCmc.CommunicationOpened += talkCmc_CommunicationOpened;
            TalkCmc.CommunicationClosed += talkCmc_CommunicationClosed;
        }

        /// <summary>
        /// Dispatch thread cycle time in milliseconds
        /// </summary>
        public override long Service_DispatchThreadTime
        {
            get { return ServiceSettings.Default.DispatchThreadTime; }
        }

        /// <summary>
        /// Depicts the priority that this service is expected to initialized, 
        /// dependent services that need other services to be initialized first
        /// are expected to give higher priority number as base services.
        /// </summary>
        public override int Service_Priority
        {
            get { return 9; }
        }
        /// <summary>
        /// Settings property providing runtime access to serializable permanent values
        /// </summary>
        public override System.Configuration.ApplicationSettingsBase Service_Settings
        {
            get { return ServiceSettings.Default; }
        }

        /// <summary>
        /// Only stores the flag; pages receive it at the next visibility rebuild, not immediately.
        /// </summary>
        protected override void Service_OnAdvancedUser(bool flag)
        {
            base.Service_OnAdvancedUser(flag);

            _usr_flag = flag;
        }

        /// <summary>
        /// On each new connection the requirements are rechecked silently, and if they fail the
        /// wizard is hidden and toolstrip visibility left as it was; otherwise the path is reloaded
        /// and visibility rebuilt from fresh controller values.
        /// </summary>
        private void talkCmc_CommunicationOpened(object sender, Vallerix.Services.CommunicationOpenedEventArgs e)
        {
            if (!CAARequirementsOK(false)) // no header messages
            {
                Hide();
                return;
            }

            // also update path if not called by service start
            CAAFilePath_Loaded = ServiceSettings.Default.CAAFilePath;

            //NOTE: If variables are not part of controller base line they have to be defined 
            //      by hand before operating following command. Use command TalkCmc.Controller.Send("VARNAME=VARVALUE").
            RefreshConditionVariables();
            // Uses the controller's flag, not _usr_flag.
            SetVisibleContent(TalkCmc.AdvancedUser);

            // Hiding the toolstrip entries relies on CpuType values being ordered, with every type
            // below TURBO1 lacking the wizard.
            if (e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1)
            {
                
                Hide();
                tsb.Visible = false;
                tsmi.Visible = false;
                tsmiSettings.Visible = false;
            }
            else
            {
                tsb.Visible = true;
                tsmi.Visible = true;
                tsmiSettings.Visible = true;
            }
        }

        private void talkCmc_CommunicationClosed(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Prompts for the CAA folder when forced or when the saved folder is empty, missing or not
        /// writable by the current user's groups; cancelling keeps the old path. The setting is
        /// written only if the resulting folder exists, e.g. a missing saved folder plus Cancel
        /// shows the error and leaves the setting unchanged.
        /// </summary>
        static public void AskForCAAPath(bool force = false)
        {
            string currentPath = ServiceSettings.Default.CAAFilePath;
            if (force || currentPath == null || currentPath == "" || !System.IO.Directory.Exists(currentPath) || !DirectoryHasPermission(currentPath, FileSystemRights.Write))
            {
                DialogCAAPath dlg = new DialogCAAPath();
                dlg.Path = currentPath;
                if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    currentPath = dlg.Path;
                }
                if (!System.IO.Directory.Exists(currentPath))
                {
                    MessageBox.Show("Failed to access chosen path!");
                    return;
                }
                ServiceSettings.Default.CAAFilePath = currentPath;      
            }
        }

        /// <summary>
        /// The prompt condition groups as force, empty name, not-create with a missing file, or a
        /// folder that is not writable. After a prompt it returns true unless, without create, the
        /// resulting file is missing; when no prompt is needed it returns false. Choosing a file
        /// saves both its name and its folder; cancelling keeps the previous name.
        /// </summary>
        static public bool AskForCAAFile(bool force = false, bool create = false)
        {
            string currentFile = ServiceSettings.Default.CAAFileName;
            // A null folder from an empty name makes DirectoryHasPermission return false, so the
            // prompt condition is met anyway.
            string currentPath = string.IsNullOrEmpty(currentFile) ? null : System.IO.Path.GetDirectoryName(currentFile);
            if (force || currentFile == null || currentFile == "" || (!create && !System.IO.File.Exists(currentFile) || !DirectoryHasPermission(currentPath, FileSystemRights.Write)))
            {
                OpenFileDialog dlg = new OpenFileDialog();
                dlg.InitialDirectory = ServiceSettings.Default.CAAFilePath;
                if (WPCbasedCAA_Selected)
                    dlg.Filter = "pmc files (*.pmc)|*.pmc|All files (*.*)|*.*";
                else
                    dlg.Filter = "dat files (*.dat)|*.dat|All files (*.*)|*.*";
                dlg.FilterIndex = 1;
                dlg.RestoreDirectory = true;
                // In create mode the dialog accepts a file name that does not exist yet.
                if (create)
                    dlg.CheckFileExists = false;
                if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    currentFile = dlg.FileName;
                    ServiceSettings.Default.CAAFileName = dlg.FileName;
                    ServiceSettings.Default.CAAFilePath = System.IO.Path.GetDirectoryName(dlg.FileName);
                }
                if (!create && !System.IO.File.Exists(currentFile))
                {
                    MessageBox.Show("Failed to access chosen file!");
                    return false;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Both limit helpers show their notice only when the CmmOp call returns true; deactivation
        /// happens on opening, activation on each closing path.
        /// </summary>
        private void DeactivateSoftwareLimits()
        {
            bool Res = CmmOp.DeactivateSoftwareLimits();

            if (Res)
                MessageBox.Show("Note: The Software Limits are disabled while GEC wizard is opened!", "Warning");
        }

        private void ActivateSoftwareLimits()
        {
            bool Res = CmmOp.ActivateSoftwareLimits();

            if (Res)
                MessageBox.Show("Note: Software limits have been reactivated!", "Warning");
        }
        #endregion Service (Override)

        #region Methods (UI)

        private void btnHelp_Click(object sender, EventArgs e)
        {
            // help is a centrally managed help (chm) file and it is displayed here using HTML help
            Help.ShowHelp(this, helpFilePath, HelpNavigator.KeywordIndex, "GEC");
        }
        #endregion Methods (UI)
    }
}
