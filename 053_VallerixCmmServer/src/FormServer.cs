/*
 * Runs the server's main window, with one tab per attached server instance and a tray icon that
 * has its own menu. The window also loads and saves its display settings. The constructor builds
 * the tray menu and reads the settings from an XML file under the common application data folder,
 * and ExitCOMServer closes every tab and writes the settings back. RegisterCOMServer,
 * UnregisterCOMServer and ExitCOMServer re-enter themselves on the UI thread when another thread
 * calls them. Instances opened from the File menu are kept in a dictionary keyed by ID, and the
 * Close command refuses any tab whose ID is not in it.
 */
using System; 
using System.IO; 
using System.Reflection; 
using System.Text; 
using System.Xml.Serialization; 
using Microsoft.Win32;
using Vallerix.Diagnostics;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;

namespace Vallerix.Cmm.Server
{
    public class FormServer : System.Windows.Forms.Form
    {
        /// <summary>
        /// Shown by both About commands; its product name also becomes the window title and the
        /// tray icon tooltip.
        /// </summary>
        private AboutBox aboutBox;
        /// <summary>
        /// Tray icon; the Load handler hides it when the settings turn it off.
        /// </summary>
        private NotifyIcon notifyIcon1;
        /// <summary>
        /// Context menu of the tray icon, filled in the constructor.
        /// </summary>
        private ContextMenuStrip contextMenu1;
        /// <summary>
        /// Tray command that restores the window through the double-click handler.
        /// </summary>
        private ToolStripMenuItem menuItem0;
        private ToolStripSeparator menuSeparator0;
        /// <summary>
        /// Tray command that opens the About box.
        /// </summary>
        private ToolStripMenuItem menuItem1;
        /// <summary>
        /// Tray Exit command; the tab handlers disable and relabel it while any tab is open.
        /// </summary>
        private ToolStripMenuItem menuItem2;

        /// <summary>
        /// Signatures that match the public methods, so Invoke can call those methods again on the
        /// UI thread.
        /// </summary>
        private delegate void RegisterCOMServerCallback(COMServer srv, bool isCOM);
        private delegate void UnregisterCOMServerCallback(COMServer srv, bool isCOM);
        private delegate void ExitCOMServerCallback();

        /// <summary>
        /// Created lazily on the first cross-thread call and reused after that.
        /// </summary>
        private RegisterCOMServerCallback RegisterCOMServerCB = null;
        private UnregisterCOMServerCallback UnregisterCOMServerCB = null;
        private ExitCOMServerCallback ExitCOMServerCB = null;

        /// <summary>
        /// SpecialFolderOption.Create only ensures the common application data folder exists;
        /// ExitCOMServer creates the Vallerix subfolders before it writes.
        /// </summary>
        private string configUrl = System.Environment.
            GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData, 
            System.Environment.SpecialFolderOption.Create) + "\\Vallerix\\Vallerix.Cmm.Server\\Config\\server.xml";

        /// <summary>
        /// Default settings, kept when the file is absent or cannot be read; IsDebugWindowVisible
        /// and IsNotifyIconVisible drive the Load and Shown handlers.
        /// </summary>
        private Interface.Properties.Server.Form.Form config = new Interface.Properties.Server.Form.Form();

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null; 
        private System.Windows.Forms.TabControl tabCOMServerControls;
        private System.Windows.Forms.MenuStrip menu;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem newToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.FolderBrowserDialog openFolder;
        private System.Windows.Forms.ToolStripMenuItem closeToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;

        /// <summary>
        /// Holds only servers created from New or Open, keyed by the same ID that names and tags
        /// their tab page.
        /// </summary>
        private Dictionary<string, COMServer> srvs = new Dictionary<string, COMServer>();

        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Event id used for every error this form traces.
        /// </summary>
        private static int baseId = 3000;

        public FormServer()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormServer));
            aboutBox = new AboutBox();

            // just adding the sys tray
            components = new System.ComponentModel.Container();
            contextMenu1 = new ContextMenuStrip();
            menuItem0 = new ToolStripMenuItem();
            menuSeparator0 = new ToolStripSeparator();
            menuItem1 = new ToolStripMenuItem();
            menuItem2 = new ToolStripMenuItem();


            this.Text = aboutBox.AssemblyProduct;
            // The menu order differs from the field order: Open Window, About, separator, Exit.
            this.contextMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.menuItem0, this.menuItem1, this.menuSeparator0, this.menuItem2 });
            this.menuItem0.Text = "O&pen Window...";
            this.menuItem0.Click += new System.EventHandler(this.notifyIcon1_DoubleClick);
            this.menuItem1.Text = "A&bout...";
            this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
            this.menuItem2.Text = "E&xit";
            this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);

            // Handing components to the icon lets Dispose release it along with the form.
            this.notifyIcon1 = new System.Windows.Forms.NotifyIcon(components);
            this.notifyIcon1.Icon = Vallerix.Cmm.Server.Properties.Resources.Vallerix_Cmm_Server;
            this.notifyIcon1.ContextMenuStrip = contextMenu1;
            this.notifyIcon1.Text = this.Text;
            this.notifyIcon1.Visible = true;
            this.notifyIcon1.DoubleClick += new System.EventHandler(this.notifyIcon1_DoubleClick);

            // Load runs before Shown, so the window is minimized first and then hidden when the
            // debug window is off.
            Shown += new EventHandler(Form1_Shown);
            Load += new EventHandler(Form1_Load);
            FormClosing += new FormClosingEventHandler(Form1_FormClosing);
            
            string outMessage = null;
            string root = "server";
            // With no file present, config stays the default instance created at field
            // initialisation.
            if (File.Exists(configUrl))
            {
                using (StreamReader sr = new StreamReader(configUrl, Encoding.UTF8))
                {
                    try
                    {
					    // The root element name must match the one ExitCOMServer writes, or the
					    // saved file will not read back.
					    XmlSerializer z = new XmlSerializer(config.GetType(), new XmlRootAttribute(root)); 
                        try
                        {
                            // If this throws, config keeps its defaults and the error is traced
                            // once the reader is closed.
                            config = (Vallerix.Cmm.Server.Interface.Properties.Server.Form.Form)z.Deserialize(sr);
                        }
                        catch (Exception e)
                        {
                            outMessage = "Error: " + this.GetType().Name
				            + " Deserialize(" + configUrl + ", " + config.GetType().ToString()
				            + ", config) exception message: " + e.Message;
                        }
                    }
                    finally
                    {
                        if(sr != null)
                            sr.Dispose();
                    }
                }
                if (outMessage != null)
                {
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Error, baseId, outMessage);
                }
            }
            // Covers a deserialization that leaves config null, so the handlers can read its flags
            // without checks.
            if (config == null)
            {
                // default file not found or corrupt
                config = new Vallerix.Cmm.Server.Interface.Properties.Server.Form.Form();
            }
        }

        /// <summary>
        /// From another thread, Invoke blocks until this same method has run on the UI thread. On
        /// the UI thread it builds a control that fills a new tab and subscribes the control to all
        /// eight server events.
        /// </summary>
        public void RegisterCOMServer(COMServer srv, bool isCOM)
        {
            if (this.InvokeRequired)
            {
                if (this.RegisterCOMServerCB == null)
                    this.RegisterCOMServerCB = this.RegisterCOMServer;
                this.Invoke(this.RegisterCOMServerCB, srv, isCOM);
            }
            else
            {
                COMServerControl csc = new COMServerControl(isCOM);
                csc.Dock = System.Windows.Forms.DockStyle.Fill;

                srv.o_Server_Error += csc.i_Error;
                srv.o_Server_Status += csc.i_Status;
                srv.o_Server_Message += csc.i_Message;
                srv.o_Server_ActualPosition += csc.i_Position;
                srv.o_Server_Loaded += csc.i_Load_Status;
                srv.o_Server_Unloaded += csc.i_Unload_Status;
                srv.o_Server_Started += csc.i_Start_Status;
                srv.o_Server_Stopped += csc.i_Stop_Status;

                // The control's Start and Stop commands reach the server only when isCOM is false.
                if (!isCOM)
                {
                    csc.o_Start += srv.i_Server_Start;
                    csc.o_Stop += srv.i_Server_Stop;
                }

                // The page key is srv.ID and its caption is srv.Name. Selecting the new page fires
                // the tab handlers, which enable Close and disable Exit.
                this.tabCOMServerControls.TabPages.Add(srv.ID, srv.Name);
                this.tabCOMServerControls.TabPages[srv.ID].Controls.Add(csc);
                this.tabCOMServerControls.TabPages[srv.ID].Tag = srv.ID;
                this.tabCOMServerControls.SelectedTab = this.tabCOMServerControls.TabPages[srv.ID];
            }
        }

        /// <summary>
        /// Undoes every subscription RegisterCOMServer made. The Start and Stop links are removed
        /// only when isCOM is false. If no tab carries srv.ID, nothing happens, and the server's
        /// dictionary entry is kept too.
        /// </summary>
        public void UnregisterCOMServer(COMServer srv, bool isCOM)
        {
            if (this.InvokeRequired)
            {
                if (this.UnregisterCOMServerCB == null)
                    this.UnregisterCOMServerCB = this.UnregisterCOMServer;
                this.Invoke(this.UnregisterCOMServerCB, srv, isCOM);
            }
            else
            {
                if (this.tabCOMServerControls.TabPages.ContainsKey(srv.ID))
                {
                    try
                    {
                        TabPage tpage = this.tabCOMServerControls.TabPages[srv.ID];
                        // Relies on RegisterCOMServer having added the server control as the
                        // page's first control.
                        COMServerControl csc = (COMServerControl)tpage.Controls[0];
                        // The control is closed before its event links are removed.
                        csc.i_Close();
                        srv.o_Server_Error -= csc.i_Error;
                        srv.o_Server_Status -= csc.i_Status;
                        srv.o_Server_Message -= csc.i_Message;
                        srv.o_Server_ActualPosition -= csc.i_Position;
                        srv.o_Server_Loaded -= csc.i_Load_Status;
                        srv.o_Server_Unloaded -= csc.i_Unload_Status;
                        srv.o_Server_Started -= csc.i_Start_Status;
                        srv.o_Server_Stopped -= csc.i_Stop_Status;
                        if (!isCOM)
                        {
                            csc.o_Start -= srv.i_Server_Start;
                            csc.o_Stop -= srv.i_Server_Stop;
                        }
                        // Removing the page raises ControlRemoved on the tab control, which
                        // updates the Close and Exit items.
                        tpage.Controls.Clear();
                        this.tabCOMServerControls.TabPages.Remove(tpage);
                    }
                    catch { }
                    // Runs even if tearing down the page threw, so the dictionary never keeps a
                    // server whose tab was removed.
                    if (this.srvs.ContainsKey(srv.ID))
                        this.srvs.Remove(srv.ID);
                }
            }
        }

        /// <summary>
        /// Folder picker for an existing instance, with the New Folder button hidden; returns null
        /// when the user cancels.
        /// </summary>
        private string GetPathCOMServer()
        {
            openFolder.ShowNewFolderButton = false;
            if (openFolder.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
            {
                return openFolder.SelectedPath;
            }
            return null;
        }

        /// <summary>
        /// Same picker with the New Folder button shown, so a new location can be made; returns
        /// null on cancel.
        /// </summary>
        private string NewPathCOMServer() 
        {
            openFolder.ShowNewFolderButton = true;
            if (openFolder.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
            {
                return openFolder.SelectedPath;
            }
            return null;
        }

        /// <summary>
        /// On the UI thread it closes each tab through CloseCOMServer, clears any pages left, then
        /// saves config with the same root name the constructor reads. Save errors are traced and
        /// not thrown.
        /// </summary>
        public void ExitCOMServer()
        {
            if (this.InvokeRequired)
            {
                if (this.ExitCOMServerCB == null)
                    this.ExitCOMServerCB = this.ExitCOMServer;
                this.Invoke(this.ExitCOMServerCB);
            }
            else
            {
                foreach (TabPage tp in this.tabCOMServerControls.TabPages)
                {
                    this.CloseCOMServer(tp);
                }
                this.tabCOMServerControls.TabPages.Clear();

                string outMessage = null;
                string root = "server";
                {
					try
                    {
                        // Creates the whole folder chain above server.xml; the call does nothing
                        // if the folders already exist.
                        Directory.CreateDirectory(Path.GetDirectoryName(this.configUrl));
                        // false overwrites any earlier settings file instead of appending to it.
                        using (StreamWriter sw = new StreamWriter(this.configUrl, false, Encoding.UTF8))
                        {
                            XmlSerializer z = new XmlSerializer(config.GetType(), new XmlRootAttribute(root)); 
                            try
                            {
                                z.Serialize(sw, config);
                            }
                            catch (Exception e)
                            {
                                outMessage = "Error: " + this.GetType().Name
					                + " Serialize(" + this.configUrl + ", " + config.GetType().ToString()
					                + ", config) exception message: " + e.Message;
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // Catches failures in creating the folder, opening the file or building
                        // the serializer.
                        outMessage = "Error: " + this.GetType().Name
					        + " Serialize(" + this.configUrl + ", " + config.GetType().ToString()
					        + ", config) exception message: " + e.Message;
                    }
                    if (outMessage != null)
                    {
                        Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Error, baseId, outMessage);
                    }
                    GC.Collect();
		        }
            }
        }

        /// <summary>
        /// The page Tag holds the server ID. Only servers in srvs can be closed here, and they are
        /// always unregistered with isCOM false. Any other page gets a warning and stays open.
        /// </summary>
        private void CloseCOMServer(TabPage tp)
        {
            if (srvs.ContainsKey(tp.Tag.ToString()))
            {
                UnregisterCOMServer(srvs[tp.Tag.ToString()], false);
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("This instance can not be closed from the GUI because it was created from an external program.\nTry closing the external program.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Minimizes the window when the debug window is off, and hides the tray icon when the
        /// settings say so.
        /// </summary>
        private void Form1_Load(object sender, System.EventArgs e)
        {
            if (!config.IsDebugWindowVisible)
            {
                this.WindowState = System.Windows.Forms.FormWindowState.Minimized;
            }

            if (!config.IsNotifyIconVisible)
            {
                this.notifyIcon1.Visible = false;
            }
        }

        /// <summary>
        /// Applies the visibility flag after the first show, so a false flag hides the window just
        /// after it appears.
        /// </summary>
        private void Form1_Shown(object sender, System.EventArgs e)
        {
            this.Visible = config.IsDebugWindowVisible;
        }

        /// <summary>
        /// Any argument equal to "gui", ignoring case, turns both flags on and shows and restores
        /// the window. The flags live in config, so ExitCOMServer saves them for later runs. Null
        /// args are ignored.
        /// </summary>
        internal void Args(string[] args)
        {
            if (args != null)
            {
                foreach (string arg in args)
                {
                    if (arg.ToLower() == "gui")
                    {
                        config.IsDebugWindowVisible = true;
                        config.IsNotifyIconVisible = true;
                        this.WindowState = System.Windows.Forms.FormWindowState.Normal;
                        this.notifyIcon1.Visible = true;
                        this.Visible = true;
                    }
                }
            }
        }

        /// <summary>
        /// A user close is cancelled so the form and its tabs stay alive. Any other close reason
        /// goes ahead, and the window is hidden in every case.
        /// </summary>
        private void Form1_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
            }
            this.Hide();
        }

        /// <summary>
        /// Shows the window, restores it from minimized and brings it to the front.
        /// </summary>
        private void notifyIcon1_DoubleClick(Object Sender, System.EventArgs e)
        {
            if (!this.Visible)
            {
                this.Visible = true;
            }
            if (this.WindowState == System.Windows.Forms.FormWindowState.Minimized)
            {
                this.WindowState = System.Windows.Forms.FormWindowState.Normal;
            }
            this.Activate();
        }

        private void menuItem1_Click(Object Sender, System.EventArgs e)
        {
            aboutBox.ShowDialog();
        }

        /// <summary>
        /// Exit is handed to ExeCOMServer instead of closing this form.
        /// </summary>
        private void menuItem2_Click(Object Sender, System.EventArgs e)
        {
            ExeCOMServer.Instance.Exit();
        }

        /// <summary>
        /// Creates a non-COM server for the chosen folder and records it under its ID.
        /// Dictionary.Add throws ArgumentException if that ID is already present.
        /// </summary>
        private void newToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string path = this.NewPathCOMServer();
            if (path != null)
            {
                COMServer srv = new COMServer(false, path);
                this.srvs.Add(srv.ID, srv);
            }
        }

        /// <summary>
        /// Same as New, but the picker does not offer to create a folder.
        /// </summary>
        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string path = this.GetPathCOMServer();
            if (path != null)
            {
                COMServer srv = new COMServer(false, path);
                this.srvs.Add(srv.ID, srv);
            }
        }

        /// <summary>
        /// Closes the selected tab; does nothing when no tab is open.
        /// </summary>
        private void closeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            TabPage tp = this.tabCOMServerControls.SelectedTab;

            if (tp != null)
            {
                this.CloseCOMServer(tp);
            }
        }

        /// <summary>
        /// File &gt; Exit shares the tray Exit path.
        /// </summary>
        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            menuItem2_Click(sender, e);
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            aboutBox.ShowDialog();
        }

        /// <summary>
        /// Runs on ControlAdded and ControlRemoved of the tab control. While any tab is open, Close
        /// is enabled and both Exit items are disabled and relabelled; otherwise the reverse
        /// applies.
        /// </summary>
        private void tabCOMServerControls_TabPageChanged(object sender, ControlEventArgs e)
        {
            if (this.tabCOMServerControls.TabCount > 0)
            {
                this.closeToolStripMenuItem.Enabled = true;
                this.exitToolStripMenuItem.Enabled = false;
                this.exitToolStripMenuItem.Text = "&Exit (forbidden!)";
                this.menuItem2.Enabled = false;
                this.menuItem2.Text = "&Exit (forbidden!)";
            }
            else
            {
                this.closeToolStripMenuItem.Enabled = false;
                this.exitToolStripMenuItem.Enabled = true;
                this.exitToolStripMenuItem.Text = "&Exit";
                this.menuItem2.Enabled = true;
                this.menuItem2.Text = "&Exit";
            }
        }

        /// <summary>
        /// Same menu-state rule, applied when the selected tab changes.
        /// </summary>
        private void tabCOMServerControls_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.tabCOMServerControls.TabCount > 0)
            {
                this.closeToolStripMenuItem.Enabled = true;
                this.exitToolStripMenuItem.Enabled = false;
                this.exitToolStripMenuItem.Text = "&Exit (forbidden!)";
                this.menuItem2.Enabled = false;
                this.menuItem2.Text = "&Exit (forbidden!)";
            }
            else
            {
                this.closeToolStripMenuItem.Enabled = false;
                this.exitToolStripMenuItem.Enabled = true;
                this.exitToolStripMenuItem.Text = "&Exit";
                this.menuItem2.Enabled = true;
                this.menuItem2.Text = "&Exit";
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components owns the tray icon, so disposing it here removes the icon.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabCOMServerControls = new System.Windows.Forms.TabControl();
            this.menu = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.closeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openFolder = new System.Windows.Forms.FolderBrowserDialog();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.menu.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabCOMServerControls
            // 
            this.tabCOMServerControls.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabCOMServerControls.Location = new System.Drawing.Point(0, 24);
            this.tabCOMServerControls.Name = "tabCOMServerControls";
            this.tabCOMServerControls.SelectedIndex = 0;
            this.tabCOMServerControls.Size = new System.Drawing.Size(517, 504);
            this.tabCOMServerControls.TabIndex = 0;
            this.tabCOMServerControls.SelectedIndexChanged += new System.EventHandler(this.tabCOMServerControls_SelectedIndexChanged);
            this.tabCOMServerControls.ControlAdded += new System.Windows.Forms.ControlEventHandler(this.tabCOMServerControls_TabPageChanged);
            this.tabCOMServerControls.ControlRemoved += new System.Windows.Forms.ControlEventHandler(this.tabCOMServerControls_TabPageChanged);
            // 
            // menu
            // 
            this.menu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menu.Location = new System.Drawing.Point(0, 0);
            this.menu.Name = "menu";
            this.menu.Size = new System.Drawing.Size(517, 24);
            this.menu.TabIndex = 1;
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.newToolStripMenuItem,
            this.openToolStripMenuItem,
            this.toolStripSeparator1,
            this.closeToolStripMenuItem,
            this.toolStripSeparator2,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "&File";
            // 
            // newToolStripMenuItem
            // 
            this.newToolStripMenuItem.Image = global::Vallerix.Cmm.Server.Properties.Resources.FileNew;
            this.newToolStripMenuItem.Name = "newToolStripMenuItem";
            this.newToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.N)));
            this.newToolStripMenuItem.ShowShortcutKeys = false;
            this.newToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.newToolStripMenuItem.Text = "&New...";
            this.newToolStripMenuItem.Click += new System.EventHandler(this.newToolStripMenuItem_Click);
            // 
            // openToolStripMenuItem
            // 
            this.openToolStripMenuItem.Image = global::Vallerix.Cmm.Server.Properties.Resources.FileOpen;
            this.openToolStripMenuItem.Name = "openToolStripMenuItem";
            this.openToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O)));
            this.openToolStripMenuItem.ShowShortcutKeys = false;
            this.openToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.openToolStripMenuItem.Text = "&Open...";
            this.openToolStripMenuItem.Click += new System.EventHandler(this.openToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(149, 6);
            // 
            // closeToolStripMenuItem
            // 
            this.closeToolStripMenuItem.Enabled = false;
            this.closeToolStripMenuItem.Name = "closeToolStripMenuItem";
            this.closeToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.closeToolStripMenuItem.ShowShortcutKeys = false;
            this.closeToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.closeToolStripMenuItem.Text = "&Close";
            this.closeToolStripMenuItem.Click += new System.EventHandler(this.closeToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(149, 6);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Image = global::Vallerix.Cmm.Server.Properties.Resources.FileExit;
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.exitToolStripMenuItem.Text = "&Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // openFolder
            // 
            this.openFolder.RootFolder = System.Environment.SpecialFolder.DesktopDirectory;
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.helpToolStripMenuItem.Text = "&Help";
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.aboutToolStripMenuItem.Text = "About...";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // FormServer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(517, 528);
            this.Controls.Add(this.tabCOMServerControls);
            this.Controls.Add(this.menu);
            this.Icon = global::Vallerix.Cmm.Server.Properties.Resources.Vallerix_Cmm_Server;
            this.MainMenuStrip = this.menu;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormServer";
            this.menu.ResumeLayout(false);
            this.menu.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
