/*
 * Shows the live state of a hand terminal attached to the machine controller in a Windows Forms
 * service window, and lets the user send reset and configuration commands to it. When TalkCmc
 * reports an open controller connection and a configured hand terminal, the window subscribes to
 * the terminal's asynchronous event stream. ReadHT polls the terminal for its version, operating
 * time, axis buttons and enable keys. Each incoming event is parsed, marshalled to the UI thread,
 * and turned into indicator values through SetKey and ClearKeys. Window bounds are tracked only in
 * the Normal state, copied into ServiceSettings on close and restored on Load.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Support.Forms;
using Vallerix.BrileLin.Driver.Communication;

namespace Vallerix.Cmm.Support.Toolbox.HT400 {
  public class ToolBoxHT400 : Services.ServiceUI {
    /// <summary>
    /// Assembly name and version of this toolbox, read once when the type is first used.
    /// </summary>
    public static string source = Assembly.GetExecutingAssembly().GetName().Name;
    public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
    public static int baseId = 10000;
    private const string helpFile = "Vallerix.Cmm.Support.Help.chm"; //HtmlHelp-file for Toolbox-Navigation
    /// <summary>
    /// Full path of the help file below the application base directory; btnConnectionDiagram_Click
    /// opens it.
    /// </summary>
    private string helpFilePath = AppDomain.CurrentDomain.BaseDirectory + "\\Help\\" + helpFile;
    private TextBox tbHT400Input;
    private GroupBox gbHT400Input;
    private Label lblOutput;
    private Label lblSend;
    private TextBox tbHT400Output;
    private Button btnSend;
    private ButtonOutput boF1;
    private Label labelVersion;
    private Label txtVersion;
    /// <summary>
    /// Set only when the controller connection opens and the hand terminal is configured. It gates
    /// event subscription and the periodic re-read in Service_OnDispatchThread.
    /// </summary>
    private bool _ControllerCommunicationOpen = false;
    private ButtonOutput boF2;
    private ButtonOutput boF3;
    private GroupBox gbFunctionKeys;
    private ButtonOutput boF10;
    private ButtonOutput boF12;
    private ButtonOutput boF11;
    private ButtonOutput boF7;
    private ButtonOutput boF9;
    private ButtonOutput boF8;
    private ButtonOutput boF4;
    private ButtonOutput boF6;
    private ButtonOutput boF5;
    private Label labelF12;
    private Label labelF11;
    private Label labelF9;
    private Label labelF8;
    private Label labelF6;
    private Label labelF5;
    private Label labelF3;
    private Label labelF2;
    private Label labelF10;
    private Label labelF7;
    private Label labelF4;
    private Label labelF1;
    private GroupBox gbButtons;
    private Label labelZ;
    private ButtonOutput boZ;
    private Label labelY;
    private ButtonOutput boY;
    private Label labelX;
    private ButtonOutput boX;
    private Label labelC;
    private ButtonOutput boC;
    private Label labelServo;
    private ButtonOutput boServo;
    private Label labelSlowFast;
    private ButtonOutput boSlowFast;
    private Label labelEmerg;
    private ButtonOutput boEmerg;
    private Label label1;
    private ButtonOutput boSC;
    private Label label2;
    private ButtonOutput boSZ;
    private Label label3;
    private ButtonOutput boSY;
    private Label label4;
    private ButtonOutput boSX;
    private Button btnReset;
    private Label lblOpTime;
    private Label txtOpTime;
    private Button btnResetHT400;
    private Button btnSwapXY;
    private Button btnConnectionDiagram;
    private Button btnResetEaglePad;
    private GroupBox gbEEPROMReset;
    private Label label5;
    private Button btnResetXY;
    private Label lblHT400ComError;
    private Panel pnlHeader;
    private FlowLayoutPanel flpMain;
    private bool _usr_flag = false;
    /// <summary>
    /// Last size and location seen while the window was in the Normal state, so minimized or
    /// maximized bounds are never persisted.
    /// </summary>
    private System.Drawing.Size pToolBoxSize;
    private Point pToolBoxLocation;

    /// <summary>
    /// Form events are wired after InitializeComponent so the controls exist when the handlers run;
    /// tsb, tsmi and tsmiSettings are the inherited toolbar button and menu entries for this
    /// service.
    /// </summary>
    public ToolBoxHT400() {
      InitializeComponent();

      Load += ToolBoxHT400_Load;
      LocationChanged += ToolBoxHT400_LocationChanged;
      SizeChanged += ToolBoxHT400_SizeChanged;
      FormClosing += ToolBoxHT400_FormClosing;

      tsb.Image = Properties.Resources.HT400;
      tsb.ImageTransparentColor = Color.Silver;
      tsb.Name = "tsbHT400";
      tsb.Size = new System.Drawing.Size(23, 22);
      tsb.ToolTipText = Service_Name;

      tsmi.Image = Properties.Resources.HT400;
      tsmi.ImageTransparentColor = Color.Silver;
      tsmi.Name = "tsmiHT400";
      tsmi.ShortcutKeyDisplayString = "";
      tsmi.Size = new System.Drawing.Size(157, 22);
      tsmi.Text = Service_Name;

      tsmiSettings.Name = "tsmiSettingsHT400";
      tsmiSettings.Size = new System.Drawing.Size(150, 22);
      tsmiSettings.Text = Service_Name + " ...";
    }

    /// <summary>
    /// A user close is cancelled and turned into Hide, so the same instance survives and can be
    /// reopened from the toolbar or menu. Window state and the last Normal bounds are copied to the
    /// settings for every close reason.
    /// </summary>
    private void ToolBoxHT400_FormClosing(object sender, FormClosingEventArgs e) {
      if(e.CloseReason == CloseReason.UserClosing) {
        e.Cancel = true;
        Hide();
      }

      ServiceSettings.Default.WindowState = this.WindowState;
      ServiceSettings.Default.Size = pToolBoxSize;
      ServiceSettings.Default.Location = pToolBoxLocation;
    }

    private void ToolBoxHT400_SizeChanged(object sender, EventArgs e) {
      // Changes made while minimized or maximized are ignored, so the restorable Normal size is
      // kept.
      if(WindowState != FormWindowState.Normal) return;
      pToolBoxSize = Size;
    }

    private void ToolBoxHT400_LocationChanged(object sender, EventArgs e) {
      if(WindowState != FormWindowState.Normal) return;
      pToolBoxLocation = Location;
    }

    /// <summary>
    /// Location and Size are applied before WindowState, so the LocationChanged and SizeChanged
    /// handlers still see the Normal state and record these values as the Normal bounds.
    /// </summary>
    private void ToolBoxHT400_Load(object sender, EventArgs e) {
      Location = ServiceSettings.Default.Location;
      Size = ServiceSettings.Default.Size;
      WindowState = ServiceSettings.Default.WindowState;
    }

    public override string Service_Name {
      get { return "Hand Terminal"; }
    }

    public override void Service_OnDispatchThread() {
      // Retries ReadHT on every dispatch tick while the shown version does not start with "V", for
      // example while it still reads "n/a" after a failed query. Once such a version is shown,
      // this periodic polling stops.
      if(_ControllerCommunicationOpen && !txtVersion.Text.StartsWith("V")) {
        this.ReadHT();
      }
    }

    /// <summary>
    /// The setting check only warns the user; its result is ignored, and the terminal is read
    /// before the click is passed to the base handler.
    /// </summary>
    protected override void Service_TsmiOnClick(object sender, EventArgs e) {
      this.IsCommunicationSettingOK();
      this.ReadHT();
      base.Service_TsmiOnClick(sender, e);
    }

    protected override void Service_OnLoad() {
      // Paired with Service_OnUnload, which removes the same two handlers.
      TalkCmc.CommunicationOpened += talkCmc_CommunicationOpened;
      TalkCmc.CommunicationClosed += talkCmc_CommunicationClosed;
    }

    protected override void Service_OnUnload() {
      TalkCmc.CommunicationOpened -= talkCmc_CommunicationOpened;
      TalkCmc.CommunicationClosed -= talkCmc_CommunicationClosed;
    }

    public override long Service_DispatchThreadTime {
      // Period for Service_OnDispatchThread, taken from the service settings.
      get { return ServiceSettings.Default.DispatchThreadTime; }
    }

    public override int Service_Priority {
      get { return 501; }
    }

    public override System.Configuration.ApplicationSettingsBase Service_Settings {
      get { return ServiceSettings.Default; }
    }

    /// <summary>
    /// The raw command group is shown only to advanced users. The Contains checks prevent adding it
    /// twice, and re-adding appends it at the end of the top-down flow, where the designer places
    /// it.
    /// </summary>
    protected override void Service_OnAdvancedUser(bool flag) {
      base.Service_OnAdvancedUser(flag);
      _usr_flag = flag;
      this.gbHT400Input.Visible = flag;
      if(flag) {
        if(!this.flpMain.Contains(gbHT400Input))
          this.flpMain.Controls.Add(gbHT400Input);
      } else {
        if(this.flpMain.Contains(gbHT400Input))
          this.flpMain.Controls.Remove(gbHT400Input);
      }
    }

    #region Windows Forms Component Designer generated code
    /// <summary>
    /// Designer layout: every indicator button starts disabled with value 0, and the header,
    /// EEPROM, button, function-key and input groups are stacked top-down in flpMain.
    /// </summary>
    private void InitializeComponent() {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolBoxHT400));
      this.tbHT400Input = new System.Windows.Forms.TextBox();
      this.gbHT400Input = new System.Windows.Forms.GroupBox();
      this.lblOutput = new System.Windows.Forms.Label();
      this.lblSend = new System.Windows.Forms.Label();
      this.tbHT400Output = new System.Windows.Forms.TextBox();
      this.btnSend = new System.Windows.Forms.Button();
      this.boF1 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelVersion = new System.Windows.Forms.Label();
      this.txtVersion = new System.Windows.Forms.Label();
      this.boF2 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF3 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.gbFunctionKeys = new System.Windows.Forms.GroupBox();
      this.labelF12 = new System.Windows.Forms.Label();
      this.labelF11 = new System.Windows.Forms.Label();
      this.labelF9 = new System.Windows.Forms.Label();
      this.labelF8 = new System.Windows.Forms.Label();
      this.labelF6 = new System.Windows.Forms.Label();
      this.labelF5 = new System.Windows.Forms.Label();
      this.labelF3 = new System.Windows.Forms.Label();
      this.labelF2 = new System.Windows.Forms.Label();
      this.labelF10 = new System.Windows.Forms.Label();
      this.labelF7 = new System.Windows.Forms.Label();
      this.labelF4 = new System.Windows.Forms.Label();
      this.labelF1 = new System.Windows.Forms.Label();
      this.boF10 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF12 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF11 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF7 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF9 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF8 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF4 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF6 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.boF5 = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.gbButtons = new System.Windows.Forms.GroupBox();
      this.labelEmerg = new System.Windows.Forms.Label();
      this.boEmerg = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.label1 = new System.Windows.Forms.Label();
      this.boSC = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.label2 = new System.Windows.Forms.Label();
      this.boSZ = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.label3 = new System.Windows.Forms.Label();
      this.boSY = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.label4 = new System.Windows.Forms.Label();
      this.boSX = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelC = new System.Windows.Forms.Label();
      this.boC = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelServo = new System.Windows.Forms.Label();
      this.boServo = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelSlowFast = new System.Windows.Forms.Label();
      this.boSlowFast = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelZ = new System.Windows.Forms.Label();
      this.boZ = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelY = new System.Windows.Forms.Label();
      this.boY = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.labelX = new System.Windows.Forms.Label();
      this.boX = new Vallerix.Cmm.Support.Forms.ButtonOutput();
      this.btnReset = new System.Windows.Forms.Button();
      this.lblOpTime = new System.Windows.Forms.Label();
      this.txtOpTime = new System.Windows.Forms.Label();
      this.btnResetHT400 = new System.Windows.Forms.Button();
      this.btnSwapXY = new System.Windows.Forms.Button();
      this.btnConnectionDiagram = new System.Windows.Forms.Button();
      this.btnResetEaglePad = new System.Windows.Forms.Button();
      this.gbEEPROMReset = new System.Windows.Forms.GroupBox();
      this.label5 = new System.Windows.Forms.Label();
      this.btnResetXY = new System.Windows.Forms.Button();
      this.lblHT400ComError = new System.Windows.Forms.Label();
      this.pnlHeader = new System.Windows.Forms.Panel();
      this.flpMain = new System.Windows.Forms.FlowLayoutPanel();
      this.gbHT400Input.SuspendLayout();
      this.gbFunctionKeys.SuspendLayout();
      this.gbButtons.SuspendLayout();
      this.gbEEPROMReset.SuspendLayout();
      this.pnlHeader.SuspendLayout();
      this.flpMain.SuspendLayout();
      this.SuspendLayout();
      // tbHT400Input
      this.tbHT400Input.Location = new System.Drawing.Point(43, 19);
      this.tbHT400Input.Name = "tbHT400Input";
      this.tbHT400Input.Size = new System.Drawing.Size(138, 20);
      this.tbHT400Input.TabIndex = 1;
      // gbHT400Input
      this.gbHT400Input.Controls.Add(this.lblOutput);
      this.gbHT400Input.Controls.Add(this.lblSend);
      this.gbHT400Input.Controls.Add(this.tbHT400Output);
      this.gbHT400Input.Controls.Add(this.btnSend);
      this.gbHT400Input.Controls.Add(this.tbHT400Input);
      this.gbHT400Input.Location = new System.Drawing.Point(3, 433);
      this.gbHT400Input.Name = "gbHT400Input";
      this.gbHT400Input.Size = new System.Drawing.Size(268, 68);
      this.gbHT400Input.TabIndex = 2;
      this.gbHT400Input.TabStop = false;
      this.gbHT400Input.Text = "Input";
      // lblOutput
      this.lblOutput.AutoSize = true;
      this.lblOutput.Location = new System.Drawing.Point(6, 45);
      this.lblOutput.Name = "lblOutput";
      this.lblOutput.Size = new System.Drawing.Size(39, 13);
      this.lblOutput.TabIndex = 5;
      this.lblOutput.Text = "Output";
      // lblSend
      this.lblSend.AutoSize = true;
      this.lblSend.Location = new System.Drawing.Point(7, 22);
      this.lblSend.Name = "lblSend";
      this.lblSend.Size = new System.Drawing.Size(31, 13);
      this.lblSend.TabIndex = 4;
      this.lblSend.Text = "Input";
      // tbHT400Output
      this.tbHT400Output.Location = new System.Drawing.Point(43, 42);
      this.tbHT400Output.Name = "tbHT400Output";
      this.tbHT400Output.Size = new System.Drawing.Size(138, 20);
      this.tbHT400Output.TabIndex = 3;
      // btnSend
      this.btnSend.Location = new System.Drawing.Point(187, 17);
      this.btnSend.Name = "btnSend";
      this.btnSend.Size = new System.Drawing.Size(75, 23);
      this.btnSend.TabIndex = 2;
      this.btnSend.Text = "Send";
      this.btnSend.UseVisualStyleBackColor = true;
      this.btnSend.Click += new System.EventHandler(this.BtnSend_Click);
      // boF1
      this.boF1.BackColor = System.Drawing.SystemColors.Control;
      this.boF1.Enabled = false;
      this.boF1.InvertedLogic = false;
      this.boF1.Location = new System.Drawing.Point(38, 19);
      this.boF1.Name = "boF1";
      this.boF1.Size = new System.Drawing.Size(23, 23);
      this.boF1.TabIndex = 3;
      this.boF1.Text = "0";
      this.boF1.UseVisualStyleBackColor = false;
      this.boF1.Value = ((short)(0));
      // labelVersion
      this.labelVersion.AutoSize = true;
      this.labelVersion.Location = new System.Drawing.Point(14, 13);
      this.labelVersion.Name = "labelVersion";
      this.labelVersion.Size = new System.Drawing.Size(63, 13);
      this.labelVersion.TabIndex = 4;
      this.labelVersion.Text = "HT Version:";
      // txtVersion
      this.txtVersion.AutoSize = true;
      this.txtVersion.Location = new System.Drawing.Point(122, 13);
      this.txtVersion.Name = "txtVersion";
      this.txtVersion.Size = new System.Drawing.Size(24, 13);
      this.txtVersion.TabIndex = 5;
      this.txtVersion.Text = "n/a";
      // boF2
      this.boF2.BackColor = System.Drawing.SystemColors.Control;
      this.boF2.Enabled = false;
      this.boF2.InvertedLogic = false;
      this.boF2.Location = new System.Drawing.Point(125, 19);
      this.boF2.Name = "boF2";
      this.boF2.Size = new System.Drawing.Size(25, 23);
      this.boF2.TabIndex = 6;
      this.boF2.Text = "0";
      this.boF2.UseVisualStyleBackColor = false;
      this.boF2.Value = ((short)(0));
      // boF3
      this.boF3.BackColor = System.Drawing.SystemColors.Control;
      this.boF3.Enabled = false;
      this.boF3.InvertedLogic = false;
      this.boF3.Location = new System.Drawing.Point(214, 19);
      this.boF3.Name = "boF3";
      this.boF3.Size = new System.Drawing.Size(24, 23);
      this.boF3.TabIndex = 7;
      this.boF3.Text = "0";
      this.boF3.UseVisualStyleBackColor = false;
      this.boF3.Value = ((short)(0));
      // gbFunctionKeys
      this.gbFunctionKeys.Controls.Add(this.labelF12);
      this.gbFunctionKeys.Controls.Add(this.labelF11);
      this.gbFunctionKeys.Controls.Add(this.labelF9);
      this.gbFunctionKeys.Controls.Add(this.labelF8);
      this.gbFunctionKeys.Controls.Add(this.labelF6);
      this.gbFunctionKeys.Controls.Add(this.labelF5);
      this.gbFunctionKeys.Controls.Add(this.labelF3);
      this.gbFunctionKeys.Controls.Add(this.labelF2);
      this.gbFunctionKeys.Controls.Add(this.labelF10);
      this.gbFunctionKeys.Controls.Add(this.labelF7);
      this.gbFunctionKeys.Controls.Add(this.labelF4);
      this.gbFunctionKeys.Controls.Add(this.labelF1);
      this.gbFunctionKeys.Controls.Add(this.boF10);
      this.gbFunctionKeys.Controls.Add(this.boF12);
      this.gbFunctionKeys.Controls.Add(this.boF11);
      this.gbFunctionKeys.Controls.Add(this.boF7);
      this.gbFunctionKeys.Controls.Add(this.boF9);
      this.gbFunctionKeys.Controls.Add(this.boF8);
      this.gbFunctionKeys.Controls.Add(this.boF4);
      this.gbFunctionKeys.Controls.Add(this.boF6);
      this.gbFunctionKeys.Controls.Add(this.boF5);
      this.gbFunctionKeys.Controls.Add(this.boF1);
      this.gbFunctionKeys.Controls.Add(this.boF3);
      this.gbFunctionKeys.Controls.Add(this.boF2);
      this.gbFunctionKeys.Location = new System.Drawing.Point(3, 287);
      this.gbFunctionKeys.Name = "gbFunctionKeys";
      this.gbFunctionKeys.Size = new System.Drawing.Size(268, 140);
      this.gbFunctionKeys.TabIndex = 8;
      this.gbFunctionKeys.TabStop = false;
      this.gbFunctionKeys.Text = "Function keys";
      // labelF12
      this.labelF12.AutoSize = true;
      this.labelF12.Location = new System.Drawing.Point(180, 111);
      this.labelF12.Name = "labelF12";
      this.labelF12.Size = new System.Drawing.Size(25, 13);
      this.labelF12.TabIndex = 28;
      this.labelF12.Text = "F12";
      // labelF11
      this.labelF11.AutoSize = true;
      this.labelF11.Location = new System.Drawing.Point(94, 111);
      this.labelF11.Name = "labelF11";
      this.labelF11.Size = new System.Drawing.Size(25, 13);
      this.labelF11.TabIndex = 27;
      this.labelF11.Text = "F11";
      // labelF9
      this.labelF9.AutoSize = true;
      this.labelF9.Location = new System.Drawing.Point(180, 82);
      this.labelF9.Name = "labelF9";
      this.labelF9.Size = new System.Drawing.Size(19, 13);
      this.labelF9.TabIndex = 26;
      this.labelF9.Text = "F9";
      // labelF8
      this.labelF8.AutoSize = true;
      this.labelF8.Location = new System.Drawing.Point(94, 82);
      this.labelF8.Name = "labelF8";
      this.labelF8.Size = new System.Drawing.Size(19, 13);
      this.labelF8.TabIndex = 25;
      this.labelF8.Text = "F8";
      // labelF6
      this.labelF6.AutoSize = true;
      this.labelF6.Location = new System.Drawing.Point(180, 53);
      this.labelF6.Name = "labelF6";
      this.labelF6.Size = new System.Drawing.Size(19, 13);
      this.labelF6.TabIndex = 24;
      this.labelF6.Text = "F6";
      // labelF5
      this.labelF5.AutoSize = true;
      this.labelF5.Location = new System.Drawing.Point(94, 53);
      this.labelF5.Name = "labelF5";
      this.labelF5.Size = new System.Drawing.Size(19, 13);
      this.labelF5.TabIndex = 23;
      this.labelF5.Text = "F5";
      // labelF3
      this.labelF3.AutoSize = true;
      this.labelF3.Location = new System.Drawing.Point(180, 24);
      this.labelF3.Name = "labelF3";
      this.labelF3.Size = new System.Drawing.Size(19, 13);
      this.labelF3.TabIndex = 22;
      this.labelF3.Text = "F3";
      // labelF2
      this.labelF2.AutoSize = true;
      this.labelF2.Location = new System.Drawing.Point(94, 24);
      this.labelF2.Name = "labelF2";
      this.labelF2.Size = new System.Drawing.Size(19, 13);
      this.labelF2.TabIndex = 21;
      this.labelF2.Text = "F2";
      // labelF10
      this.labelF10.AutoSize = true;
      this.labelF10.Location = new System.Drawing.Point(7, 111);
      this.labelF10.Name = "labelF10";
      this.labelF10.Size = new System.Drawing.Size(25, 13);
      this.labelF10.TabIndex = 20;
      this.labelF10.Text = "F10";
      // labelF7
      this.labelF7.AutoSize = true;
      this.labelF7.Location = new System.Drawing.Point(7, 82);
      this.labelF7.Name = "labelF7";
      this.labelF7.Size = new System.Drawing.Size(19, 13);
      this.labelF7.TabIndex = 19;
      this.labelF7.Text = "F7";
      // labelF4
      this.labelF4.AutoSize = true;
      this.labelF4.Location = new System.Drawing.Point(7, 53);
      this.labelF4.Name = "labelF4";
      this.labelF4.Size = new System.Drawing.Size(19, 13);
      this.labelF4.TabIndex = 18;
      this.labelF4.Text = "F4";
      // labelF1
      this.labelF1.AutoSize = true;
      this.labelF1.Location = new System.Drawing.Point(7, 24);
      this.labelF1.Name = "labelF1";
      this.labelF1.Size = new System.Drawing.Size(19, 13);
      this.labelF1.TabIndex = 17;
      this.labelF1.Text = "F1";
      // boF10
      this.boF10.BackColor = System.Drawing.SystemColors.Control;
      this.boF10.Enabled = false;
      this.boF10.InvertedLogic = false;
      this.boF10.Location = new System.Drawing.Point(38, 106);
      this.boF10.Name = "boF10";
      this.boF10.Size = new System.Drawing.Size(23, 23);
      this.boF10.TabIndex = 14;
      this.boF10.Text = "0";
      this.boF10.UseVisualStyleBackColor = false;
      this.boF10.Value = ((short)(0));
      // boF12
      this.boF12.BackColor = System.Drawing.SystemColors.Control;
      this.boF12.Enabled = false;
      this.boF12.InvertedLogic = false;
      this.boF12.Location = new System.Drawing.Point(214, 106);
      this.boF12.Name = "boF12";
      this.boF12.Size = new System.Drawing.Size(24, 23);
      this.boF12.TabIndex = 16;
      this.boF12.Text = "0";
      this.boF12.UseVisualStyleBackColor = false;
      this.boF12.Value = ((short)(0));
      // boF11
      this.boF11.BackColor = System.Drawing.SystemColors.Control;
      this.boF11.Enabled = false;
      this.boF11.InvertedLogic = false;
      this.boF11.Location = new System.Drawing.Point(125, 106);
      this.boF11.Name = "boF11";
      this.boF11.Size = new System.Drawing.Size(25, 23);
      this.boF11.TabIndex = 15;
      this.boF11.Text = "0";
      this.boF11.UseVisualStyleBackColor = false;
      this.boF11.Value = ((short)(0));
      // boF7
      this.boF7.BackColor = System.Drawing.SystemColors.Control;
      this.boF7.Enabled = false;
      this.boF7.InvertedLogic = false;
      this.boF7.Location = new System.Drawing.Point(38, 77);
      this.boF7.Name = "boF7";
      this.boF7.Size = new System.Drawing.Size(23, 23);
      this.boF7.TabIndex = 11;
      this.boF7.Text = "0";
      this.boF7.UseVisualStyleBackColor = false;
      this.boF7.Value = ((short)(0));
      // boF9
      this.boF9.BackColor = System.Drawing.SystemColors.Control;
      this.boF9.Enabled = false;
      this.boF9.InvertedLogic = false;
      this.boF9.Location = new System.Drawing.Point(214, 77);
      this.boF9.Name = "boF9";
      this.boF9.Size = new System.Drawing.Size(24, 23);
      this.boF9.TabIndex = 13;
      this.boF9.Text = "0";
      this.boF9.UseVisualStyleBackColor = false;
      this.boF9.Value = ((short)(0));
      // boF8
      this.boF8.BackColor = System.Drawing.SystemColors.Control;
      this.boF8.Enabled = false;
      this.boF8.InvertedLogic = false;
      this.boF8.Location = new System.Drawing.Point(125, 77);
      this.boF8.Name = "boF8";
      this.boF8.Size = new System.Drawing.Size(25, 23);
      this.boF8.TabIndex = 12;
      this.boF8.Text = "0";
      this.boF8.UseVisualStyleBackColor = false;
      this.boF8.Value = ((short)(0));
      // boF4
      this.boF4.BackColor = System.Drawing.SystemColors.Control;
      this.boF4.Enabled = false;
      this.boF4.InvertedLogic = false;
      this.boF4.Location = new System.Drawing.Point(38, 48);
      this.boF4.Name = "boF4";
      this.boF4.Size = new System.Drawing.Size(23, 23);
      this.boF4.TabIndex = 8;
      this.boF4.Text = "0";
      this.boF4.UseVisualStyleBackColor = false;
      this.boF4.Value = ((short)(0));
      // boF6
      this.boF6.BackColor = System.Drawing.SystemColors.Control;
      this.boF6.Enabled = false;
      this.boF6.InvertedLogic = false;
      this.boF6.Location = new System.Drawing.Point(214, 48);
      this.boF6.Name = "boF6";
      this.boF6.Size = new System.Drawing.Size(24, 23);
      this.boF6.TabIndex = 10;
      this.boF6.Text = "0";
      this.boF6.UseVisualStyleBackColor = false;
      this.boF6.Value = ((short)(0));
      // boF5
      this.boF5.BackColor = System.Drawing.SystemColors.Control;
      this.boF5.Enabled = false;
      this.boF5.InvertedLogic = false;
      this.boF5.Location = new System.Drawing.Point(125, 48);
      this.boF5.Name = "boF5";
      this.boF5.Size = new System.Drawing.Size(25, 23);
      this.boF5.TabIndex = 9;
      this.boF5.Text = "0";
      this.boF5.UseVisualStyleBackColor = false;
      this.boF5.Value = ((short)(0));
      // gbButtons
      this.gbButtons.Controls.Add(this.labelEmerg);
      this.gbButtons.Controls.Add(this.boEmerg);
      this.gbButtons.Controls.Add(this.label1);
      this.gbButtons.Controls.Add(this.boSC);
      this.gbButtons.Controls.Add(this.label2);
      this.gbButtons.Controls.Add(this.boSZ);
      this.gbButtons.Controls.Add(this.label3);
      this.gbButtons.Controls.Add(this.boSY);
      this.gbButtons.Controls.Add(this.label4);
      this.gbButtons.Controls.Add(this.boSX);
      this.gbButtons.Controls.Add(this.labelC);
      this.gbButtons.Controls.Add(this.boC);
      this.gbButtons.Controls.Add(this.labelServo);
      this.gbButtons.Controls.Add(this.boServo);
      this.gbButtons.Controls.Add(this.labelSlowFast);
      this.gbButtons.Controls.Add(this.boSlowFast);
      this.gbButtons.Controls.Add(this.labelZ);
      this.gbButtons.Controls.Add(this.boZ);
      this.gbButtons.Controls.Add(this.labelY);
      this.gbButtons.Controls.Add(this.boY);
      this.gbButtons.Controls.Add(this.labelX);
      this.gbButtons.Controls.Add(this.boX);
      this.gbButtons.Location = new System.Drawing.Point(3, 153);
      this.gbButtons.Name = "gbButtons";
      this.gbButtons.Size = new System.Drawing.Size(268, 128);
      this.gbButtons.TabIndex = 9;
      this.gbButtons.TabStop = false;
      this.gbButtons.Text = "Buttons";
      // labelEmerg
      this.labelEmerg.AutoSize = true;
      this.labelEmerg.Location = new System.Drawing.Point(178, 100);
      this.labelEmerg.Name = "labelEmerg";
      this.labelEmerg.Size = new System.Drawing.Size(37, 13);
      this.labelEmerg.TabIndex = 48;
      this.labelEmerg.Text = "Emerg";
      this.labelEmerg.Visible = false;
      // boEmerg
      this.boEmerg.BackColor = System.Drawing.SystemColors.Control;
      this.boEmerg.Enabled = false;
      this.boEmerg.InvertedLogic = false;
      this.boEmerg.Location = new System.Drawing.Point(221, 95);
      this.boEmerg.Name = "boEmerg";
      this.boEmerg.Size = new System.Drawing.Size(23, 23);
      this.boEmerg.TabIndex = 49;
      this.boEmerg.Text = "0";
      this.boEmerg.UseVisualStyleBackColor = false;
      this.boEmerg.Value = ((short)(0));
      this.boEmerg.Visible = false;
      // label1
      this.label1.AutoSize = true;
      this.label1.Location = new System.Drawing.Point(193, 62);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(21, 13);
      this.label1.TabIndex = 46;
      this.label1.Text = "SC";
      // boSC
      this.boSC.BackColor = System.Drawing.SystemColors.Control;
      this.boSC.Enabled = false;
      this.boSC.InvertedLogic = false;
      this.boSC.Location = new System.Drawing.Point(220, 57);
      this.boSC.Name = "boSC";
      this.boSC.Size = new System.Drawing.Size(23, 23);
      this.boSC.TabIndex = 47;
      this.boSC.Text = "0";
      this.boSC.UseVisualStyleBackColor = false;
      this.boSC.Value = ((short)(0));
      // label2
      this.label2.AutoSize = true;
      this.label2.Location = new System.Drawing.Point(133, 62);
      this.label2.Name = "label2";
      this.label2.Size = new System.Drawing.Size(21, 13);
      this.label2.TabIndex = 44;
      this.label2.Text = "SZ";
      // boSZ
      this.boSZ.BackColor = System.Drawing.SystemColors.Control;
      this.boSZ.Enabled = false;
      this.boSZ.InvertedLogic = false;
      this.boSZ.Location = new System.Drawing.Point(160, 57);
      this.boSZ.Name = "boSZ";
      this.boSZ.Size = new System.Drawing.Size(23, 23);
      this.boSZ.TabIndex = 45;
      this.boSZ.Text = "0";
      this.boSZ.UseVisualStyleBackColor = false;
      this.boSZ.Value = ((short)(0));
      // label3
      this.label3.AutoSize = true;
      this.label3.Location = new System.Drawing.Point(73, 62);
      this.label3.Name = "label3";
      this.label3.Size = new System.Drawing.Size(21, 13);
      this.label3.TabIndex = 42;
      this.label3.Text = "SY";
      // boSY
      this.boSY.BackColor = System.Drawing.SystemColors.Control;
      this.boSY.Enabled = false;
      this.boSY.InvertedLogic = false;
      this.boSY.Location = new System.Drawing.Point(100, 57);
      this.boSY.Name = "boSY";
      this.boSY.Size = new System.Drawing.Size(23, 23);
      this.boSY.TabIndex = 43;
      this.boSY.Text = "0";
      this.boSY.UseVisualStyleBackColor = false;
      this.boSY.Value = ((short)(0));
      // label4
      this.label4.AutoSize = true;
      this.label4.Location = new System.Drawing.Point(13, 62);
      this.label4.Name = "label4";
      this.label4.Size = new System.Drawing.Size(21, 13);
      this.label4.TabIndex = 40;
      this.label4.Text = "SX";
      // boSX
      this.boSX.BackColor = System.Drawing.SystemColors.Control;
      this.boSX.Enabled = false;
      this.boSX.InvertedLogic = false;
      this.boSX.Location = new System.Drawing.Point(40, 57);
      this.boSX.Name = "boSX";
      this.boSX.Size = new System.Drawing.Size(23, 23);
      this.boSX.TabIndex = 41;
      this.boSX.Text = "0";
      this.boSX.UseVisualStyleBackColor = false;
      this.boSX.Value = ((short)(0));
      // labelC
      this.labelC.AutoSize = true;
      this.labelC.Location = new System.Drawing.Point(200, 29);
      this.labelC.Name = "labelC";
      this.labelC.Size = new System.Drawing.Size(14, 13);
      this.labelC.TabIndex = 38;
      this.labelC.Text = "C";
      // boC
      this.boC.BackColor = System.Drawing.SystemColors.Control;
      this.boC.Enabled = false;
      this.boC.InvertedLogic = false;
      this.boC.Location = new System.Drawing.Point(220, 25);
      this.boC.Name = "boC";
      this.boC.Size = new System.Drawing.Size(23, 23);
      this.boC.TabIndex = 39;
      this.boC.Text = "0";
      this.boC.UseVisualStyleBackColor = false;
      this.boC.Value = ((short)(0));
      // labelServo
      this.labelServo.AutoSize = true;
      this.labelServo.Location = new System.Drawing.Point(103, 100);
      this.labelServo.Name = "labelServo";
      this.labelServo.Size = new System.Drawing.Size(35, 13);
      this.labelServo.TabIndex = 36;
      this.labelServo.Text = "Servo";
      // boServo
      this.boServo.BackColor = System.Drawing.SystemColors.Control;
      this.boServo.Enabled = false;
      this.boServo.InvertedLogic = false;
      this.boServo.Location = new System.Drawing.Point(144, 95);
      this.boServo.Name = "boServo";
      this.boServo.Size = new System.Drawing.Size(23, 23);
      this.boServo.TabIndex = 37;
      this.boServo.Text = "0";
      this.boServo.UseVisualStyleBackColor = false;
      this.boServo.Value = ((short)(0));
      // labelSlowFast
      this.labelSlowFast.AutoSize = true;
      this.labelSlowFast.Location = new System.Drawing.Point(9, 100);
      this.labelSlowFast.Name = "labelSlowFast";
      this.labelSlowFast.Size = new System.Drawing.Size(55, 13);
      this.labelSlowFast.TabIndex = 34;
      this.labelSlowFast.Text = "Slow/Fast";
      // boSlowFast
      this.boSlowFast.BackColor = System.Drawing.SystemColors.Control;
      this.boSlowFast.Enabled = false;
      this.boSlowFast.InvertedLogic = false;
      this.boSlowFast.Location = new System.Drawing.Point(66, 95);
      this.boSlowFast.Name = "boSlowFast";
      this.boSlowFast.Size = new System.Drawing.Size(23, 23);
      this.boSlowFast.TabIndex = 35;
      this.boSlowFast.Text = "0";
      this.boSlowFast.UseVisualStyleBackColor = false;
      this.boSlowFast.Value = ((short)(0));
      // labelZ
      this.labelZ.AutoSize = true;
      this.labelZ.Location = new System.Drawing.Point(140, 29);
      this.labelZ.Name = "labelZ";
      this.labelZ.Size = new System.Drawing.Size(14, 13);
      this.labelZ.TabIndex = 32;
      this.labelZ.Text = "Z";
      // boZ
      this.boZ.BackColor = System.Drawing.SystemColors.Control;
      this.boZ.Enabled = false;
      this.boZ.InvertedLogic = false;
      this.boZ.Location = new System.Drawing.Point(160, 25);
      this.boZ.Name = "boZ";
      this.boZ.Size = new System.Drawing.Size(23, 23);
      this.boZ.TabIndex = 33;
      this.boZ.Text = "0";
      this.boZ.UseVisualStyleBackColor = false;
      this.boZ.Value = ((short)(0));
      // labelY
      this.labelY.AutoSize = true;
      this.labelY.Location = new System.Drawing.Point(80, 29);
      this.labelY.Name = "labelY";
      this.labelY.Size = new System.Drawing.Size(14, 13);
      this.labelY.TabIndex = 30;
      this.labelY.Text = "Y";
      // boY
      this.boY.BackColor = System.Drawing.SystemColors.Control;
      this.boY.Enabled = false;
      this.boY.InvertedLogic = false;
      this.boY.Location = new System.Drawing.Point(100, 25);
      this.boY.Name = "boY";
      this.boY.Size = new System.Drawing.Size(23, 23);
      this.boY.TabIndex = 31;
      this.boY.Text = "0";
      this.boY.UseVisualStyleBackColor = false;
      this.boY.Value = ((short)(0));
      // labelX
      this.labelX.AutoSize = true;
      this.labelX.Location = new System.Drawing.Point(20, 29);
      this.labelX.Name = "labelX";
      this.labelX.Size = new System.Drawing.Size(14, 13);
      this.labelX.TabIndex = 29;
      this.labelX.Text = "X";
      // boX
      this.boX.BackColor = System.Drawing.SystemColors.Control;
      this.boX.Enabled = false;
      this.boX.InvertedLogic = false;
      this.boX.Location = new System.Drawing.Point(40, 25);
      this.boX.Name = "boX";
      this.boX.Size = new System.Drawing.Size(23, 23);
      this.boX.TabIndex = 29;
      this.boX.Text = "0";
      this.boX.UseVisualStyleBackColor = false;
      this.boX.Value = ((short)(0));
      // btnReset
      this.btnReset.Enabled = false;
      this.btnReset.Location = new System.Drawing.Point(10, 65);
      this.btnReset.Name = "btnReset";
      this.btnReset.Size = new System.Drawing.Size(120, 23);
      this.btnReset.TabIndex = 10;
      this.btnReset.Text = "Reset Hand Terminal";
      this.btnReset.UseVisualStyleBackColor = true;
      this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
      // lblOpTime
      this.lblOpTime.AutoSize = true;
      this.lblOpTime.Location = new System.Drawing.Point(14, 30);
      this.lblOpTime.Name = "lblOpTime";
      this.lblOpTime.Size = new System.Drawing.Size(103, 13);
      this.lblOpTime.TabIndex = 11;
      this.lblOpTime.Text = "Operating time [min]:";
      // txtOpTime
      this.txtOpTime.AutoSize = true;
      this.txtOpTime.Location = new System.Drawing.Point(123, 30);
      this.txtOpTime.Name = "txtOpTime";
      this.txtOpTime.Size = new System.Drawing.Size(24, 13);
      this.txtOpTime.TabIndex = 12;
      this.txtOpTime.Text = "n/a";
      // btnResetHT400
      this.btnResetHT400.Enabled = false;
      this.btnResetHT400.Location = new System.Drawing.Point(119, 14);
      this.btnResetHT400.Name = "btnResetHT400";
      this.btnResetHT400.Size = new System.Drawing.Size(56, 23);
      this.btnResetHT400.TabIndex = 13;
      this.btnResetHT400.Text = "HT400";
      this.btnResetHT400.UseVisualStyleBackColor = true;
      this.btnResetHT400.Click += new System.EventHandler(this.btnResetHT400_Click);
      // btnSwapXY
      this.btnSwapXY.Enabled = false;
      this.btnSwapXY.Location = new System.Drawing.Point(181, 41);
      this.btnSwapXY.Name = "btnSwapXY";
      this.btnSwapXY.Size = new System.Drawing.Size(80, 23);
      this.btnSwapXY.TabIndex = 14;
      this.btnSwapXY.Text = "Swap XY";
      this.btnSwapXY.UseVisualStyleBackColor = true;
      this.btnSwapXY.Click += new System.EventHandler(this.btnSwapXY_Click);
      // btnConnectionDiagram
      this.btnConnectionDiagram.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
      this.btnConnectionDiagram.Font = new System.Drawing.Font("Arial Rounded MT Bold", 21.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.btnConnectionDiagram.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
      this.btnConnectionDiagram.Image = ((System.Drawing.Image)(resources.GetObject("btnConnectionDiagram.Image")));
      this.btnConnectionDiagram.Location = new System.Drawing.Point(238, 6);
      this.btnConnectionDiagram.Name = "btnConnectionDiagram";
      this.btnConnectionDiagram.Size = new System.Drawing.Size(24, 24);
      this.btnConnectionDiagram.TabIndex = 15;
      this.btnConnectionDiagram.UseVisualStyleBackColor = true;
      this.btnConnectionDiagram.Visible = false;
      this.btnConnectionDiagram.Click += new System.EventHandler(this.btnConnectionDiagram_Click);
      // btnResetEaglePad
      this.btnResetEaglePad.Enabled = false;
      this.btnResetEaglePad.Location = new System.Drawing.Point(181, 14);
      this.btnResetEaglePad.Name = "btnResetEaglePad";
      this.btnResetEaglePad.Size = new System.Drawing.Size(80, 23);
      this.btnResetEaglePad.TabIndex = 16;
      this.btnResetEaglePad.Text = "EaglePad";
      this.btnResetEaglePad.UseVisualStyleBackColor = true;
      this.btnResetEaglePad.Click += new System.EventHandler(this.btnResetEaglePad_Click);
      // gbEEPROMReset
      this.gbEEPROMReset.Controls.Add(this.label5);
      this.gbEEPROMReset.Controls.Add(this.btnResetHT400);
      this.gbEEPROMReset.Controls.Add(this.btnResetEaglePad);
      this.gbEEPROMReset.Location = new System.Drawing.Point(3, 104);
      this.gbEEPROMReset.Name = "gbEEPROMReset";
      this.gbEEPROMReset.Size = new System.Drawing.Size(268, 43);
      this.gbEEPROMReset.TabIndex = 17;
      this.gbEEPROMReset.TabStop = false;
      // label5
      this.label5.AutoSize = true;
      this.label5.Location = new System.Drawing.Point(7, 19);
      this.label5.Name = "label5";
      this.label5.Size = new System.Drawing.Size(87, 13);
      this.label5.TabIndex = 18;
      this.label5.Text = "Reset EEPROM:";
      // btnResetXY
      this.btnResetXY.Enabled = false;
      this.btnResetXY.Location = new System.Drawing.Point(181, 65);
      this.btnResetXY.Name = "btnResetXY";
      this.btnResetXY.Size = new System.Drawing.Size(80, 23);
      this.btnResetXY.TabIndex = 18;
      this.btnResetXY.Text = "Reset XY";
      this.btnResetXY.UseVisualStyleBackColor = true;
      this.btnResetXY.Click += new System.EventHandler(this.btnResetXY_Click);
      // lblHT400ComError
      this.lblHT400ComError.AutoSize = true;
      this.lblHT400ComError.Location = new System.Drawing.Point(12, 13);
      this.lblHT400ComError.MaximumSize = new System.Drawing.Size(170, 0);
      this.lblHT400ComError.Name = "lblHT400ComError";
      this.lblHT400ComError.Size = new System.Drawing.Size(146, 39);
      this.lblHT400ComError.TabIndex = 19;
      this.lblHT400ComError.Text = "HT400 Communication Error! Please review connection settings!";
      this.lblHT400ComError.Visible = false;
      // pnlHeader
      this.pnlHeader.Controls.Add(this.lblHT400ComError);
      this.pnlHeader.Controls.Add(this.labelVersion);
      this.pnlHeader.Controls.Add(this.btnResetXY);
      this.pnlHeader.Controls.Add(this.txtVersion);
      this.pnlHeader.Controls.Add(this.btnReset);
      this.pnlHeader.Controls.Add(this.btnConnectionDiagram);
      this.pnlHeader.Controls.Add(this.lblOpTime);
      this.pnlHeader.Controls.Add(this.btnSwapXY);
      this.pnlHeader.Controls.Add(this.txtOpTime);
      this.pnlHeader.Location = new System.Drawing.Point(3, 3);
      this.pnlHeader.Name = "pnlHeader";
      this.pnlHeader.Size = new System.Drawing.Size(268, 95);
      this.pnlHeader.TabIndex = 20;
      // flpMain
      this.flpMain.AutoSize = true;
      this.flpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.flpMain.Controls.Add(this.pnlHeader);
      this.flpMain.Controls.Add(this.gbEEPROMReset);
      this.flpMain.Controls.Add(this.gbButtons);
      this.flpMain.Controls.Add(this.gbFunctionKeys);
      this.flpMain.Controls.Add(this.gbHT400Input);
      this.flpMain.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
      this.flpMain.Location = new System.Drawing.Point(1, 3);
      this.flpMain.Name = "flpMain";
      this.flpMain.Size = new System.Drawing.Size(274, 504);
      this.flpMain.TabIndex = 21;
      // ToolBoxHT400
      this.AutoSize = true;
      this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.ClientSize = new System.Drawing.Size(278, 513);
      this.Controls.Add(this.flpMain);
      this.Name = "ToolBoxHT400";
      this.Text = "Hand Terminal Connection Interface";
      this.gbHT400Input.ResumeLayout(false);
      this.gbHT400Input.PerformLayout();
      this.gbFunctionKeys.ResumeLayout(false);
      this.gbFunctionKeys.PerformLayout();
      this.gbButtons.ResumeLayout(false);
      this.gbButtons.PerformLayout();
      this.gbEEPROMReset.ResumeLayout(false);
      this.gbEEPROMReset.PerformLayout();
      this.pnlHeader.ResumeLayout(false);
      this.pnlHeader.PerformLayout();
      this.flpMain.ResumeLayout(false);
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion

    /* Communication events handling */
    #region Communication Events

    private void talkCmc_CommunicationClosed(object sender, EventArgs e) {
      // Clearing the flag stops the re-reads in Service_OnDispatchThread.
      _ControllerCommunicationOpen = false;
      Close_Communication();
    }

    private void talkCmc_CommunicationOpened(object sender, Vallerix.Services.CommunicationOpenedEventArgs e) {
      // CPU types below TURBO1 hide the window and its entries. The IsConfigured branch below runs
      // regardless and sets visibility again, so its result decides the final state.
      if(e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1) {
        this.Hide();
        this.tsb.Visible = false;
        this.tsmi.Visible = false;
        this.tsmiSettings.Visible = false;
      }

      if(TalkCmc.HandTerminal.IsConfigured) {
        this.tsb.Visible = true;
        this.tsmi.Visible = true;
        this.tsmiSettings.Visible = true;
        // The flag must be set before Open_Communication, which does nothing while it is false.
        this._ControllerCommunicationOpen = true;
        this.Open_Communication();
      } else {
        this.Hide();
        this.tsb.Visible = false;
        this.tsmi.Visible = false;
        this.tsmiSettings.Visible = false;
      }
    }

    private void Close_Communication() {
      if(Visible && _ControllerCommunicationOpen)
        TalkCmc.HandTerminal.Communication.CommunicationEvent -= Process_Ht400Event;
    }

    private void Open_Communication() {
      // Enable communication line with Hand Terminal
      if(_ControllerCommunicationOpen) {
        // Each call adds a handler to the terminal's event, then reads the terminal at once so the
        // display matches the current state.
        TalkCmc.HandTerminal.Communication.CommunicationEvent += Process_Ht400Event;
        this.ReadHT();
      }
    }

    private bool IsCommunicationSettingOK() {
      // && binds tighter than ||, so there are two mismatch cases: RS232 configured while Ethernet
      // communication is enabled, or Ethernet configured while it is disabled.
      if(TalkCmc.HandTerminal.Communication.CommunicationSetting.Connection.Type == (int)Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Types.Rs232 && TalkCmc.HTCommunicationViaEthernetEnabled ||
         TalkCmc.HandTerminal.Communication.CommunicationSetting.Connection.Type == (int)Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Types.Ethernet && !TalkCmc.HTCommunicationViaEthernetEnabled) {
        MessageBox.Show("Incorrect setting for hand terminal function key communication detected (Ethernet vs RS232)! Please review page 'General / Options' in the tuning wizard.");
        return false;
      }
      return true;
    }

    private void ReadHT() {
      string reply = "";
      // A negative count from Send is treated as a failed exchange; any other count counts as
      // success.
      int cnt = TalkCmc.HandTerminal.Send(":$?V", ref reply);
      // On failure, every terminal command button is disabled and the error label and help button
      // are shown, so no command can be sent blind.
      if(cnt < 0) {
        txtVersion.Text = "n/a";
        txtOpTime.Text = "n/a";
        btnReset.Enabled = false;
        btnResetHT400.Enabled = false;
        btnResetEaglePad.Enabled = false;
        btnSwapXY.Enabled = false;
        btnResetXY.Enabled = false;
        btnConnectionDiagram.Visible = true;
        lblHT400ComError.Visible = true;
        return;
      }
      // Drops the first two characters of the reply; a ten-character reply leaves its last eight
      // as the version text.
      txtVersion.Text = reply.Remove(0, 2);
      btnReset.Enabled = true;
      btnResetHT400.Enabled = true;
      btnResetEaglePad.Enabled = true;
      btnSwapXY.Enabled = true;
      btnResetXY.Enabled = true;
      btnConnectionDiagram.Visible = false;
      lblHT400ComError.Visible = false;
      // A controller value of exactly 1 hides the operating time, the EEPROM reset group and the
      // button group; any other value shows them.
      if(TalkCmc.Controller.SendQueryInt("P120") != 1) {
        reply = "";
        if(TalkCmc.HandTerminal.Send(":$?TB", ref reply) >= 0) {
          // Characters after the fourth are read as hexadecimal; a remainder of "01F4" displays
          // 500. Non-hex text makes Convert.ToInt32 throw.
          txtOpTime.Text = Convert.ToInt32(reply.Remove(0, 4), 16).ToString();
        }
        txtOpTime.Visible = true;
        lblOpTime.Visible = true;
        gbEEPROMReset.Visible = true;
        gbButtons.Visible = true;
        if(!this.flpMain.Contains(gbEEPROMReset))
          this.flpMain.Controls.Add(gbEEPROMReset);
        if(!this.flpMain.Contains(gbButtons))
          this.flpMain.Controls.Add(gbButtons);
      } else {
        txtOpTime.Visible = false;
        lblOpTime.Visible = false;
        gbEEPROMReset.Visible = false;
        gbButtons.Visible = false;
        if(this.flpMain.Contains(gbEEPROMReset))
          this.flpMain.Controls.Remove(gbEEPROMReset);
        if(this.flpMain.Contains(gbButtons))
          this.flpMain.Controls.Remove(gbButtons);
      }
      reply = "";
      if(TalkCmc.HandTerminal.Send(":$?J", ref reply) >= 0) {
        // Four hex characters starting at index 4 are parsed into a byte, so values above FF throw
        // OverflowException. Example: "0028" is 0x28, which sets bits 3 and 5 and turns on X and
        // Z.
        byte buttons = Byte.Parse(reply.Substring(4, 4), System.Globalization.NumberStyles.HexNumber);
        boX.Value = IsBitSet(buttons, 3) ? (short)1 : (short)0;
        boY.Value = IsBitSet(buttons, 4) ? (short)1 : (short)0;
        boZ.Value = IsBitSet(buttons, 5) ? (short)1 : (short)0;
        boC.Value = IsBitSet(buttons, 6) ? (short)1 : (short)0;
      }
      reply = "";
      if(TalkCmc.HandTerminal.Send(":$?B", ref reply) >= 0) {
        // Four two-character fields at offsets 3, 6, 9 and 12; only "FF" counts as on. A reply
        // shorter than 14 characters throws ArgumentOutOfRangeException.
        boSX.Value = reply.Substring(3, 2) == "FF" ? (short)1 : (short)0;
        boSY.Value = reply.Substring(6, 2) == "FF" ? (short)1 : (short)0;
        boSZ.Value = reply.Substring(9, 2) == "FF" ? (short)1 : (short)0;
        boSC.Value = reply.Substring(12, 2) == "FF" ? (short)1 : (short)0;
      }
    }

    /// <summary>
    /// Runs on the communication thread; each branch uses Invoke to run its control updates
    /// synchronously on the UI thread. The length check guarantees index 4 exists.
    /// </summary>
    private void Process_Ht400Event(IDevice sender, DataEventArgs e) { //event async from HT400
      string receivedData = e.Data.ToString();
      if(receivedData.StartsWith(":$NH") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          SetKey('e');
        }));
      } else if(receivedData.StartsWith(":$AE") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          SetKey('s');
        }));
      } else if(receivedData.StartsWith(":$SL") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          // For ":$SLF0", index 4 is 'F', so Slow/Fast shows 1; any other character shows 0.
          boSlowFast.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$FX") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boX.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$FY") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boY.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$FZ") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boZ.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$FC") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boC.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$F") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          // Index 3 holds the key code: ":$F3.." lights F3, and 'A', 'B' and 'D' light F10, F11
          // and F12. A code with no case only clears the keys.
          SetKey(receivedData[3]);
        }));
      } else if(receivedData.StartsWith(":$SX") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boSX.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$SY") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boSY.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$SZ") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boSZ.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      } else if(receivedData.StartsWith(":$SC") && receivedData.Length >= 6) {
        this.Invoke((MethodInvoker)(() => {
          tbHT400Output.Text = receivedData;
          ClearKeys();
          boSC.Value = receivedData[4] == 'F' ? (short)1 : (short)0;
        }));
      }
    }

    /// <summary>
    /// By default only momentary keys are cleared. The axis and enable indicators keep their last
    /// state unless all is true, as after a reset or swap command.
    /// </summary>
    private void ClearKeys(bool all = false) {
      boF1.Value = 0;
      boF2.Value = 0;
      boF3.Value = 0;
      boF4.Value = 0;
      boF5.Value = 0;
      boF6.Value = 0;
      boF7.Value = 0;
      boF8.Value = 0;
      boF9.Value = 0;
      boF10.Value = 0;
      boF11.Value = 0;
      boF12.Value = 0;
      boEmerg.Value = 0;
      boServo.Value = 0;
      boSlowFast.Value = 0;
      if (all) {
        boX.Value = 0;
        boY.Value = 0;
        boZ.Value = 0;
        boC.Value = 0;
        boSX.Value = 0;
        boSY.Value = 0;
        boSZ.Value = 0;
        boSC.Value = 0;
      }
    }

    private void SetKey(char key) {
      // Clearing first leaves at most one momentary key lit; an unknown character just clears.
      ClearKeys();
      switch(key) {
        case '1':
          boF1.Value = 1;
          break;
        case '2':
          boF2.Value = 1;
          break;
        case '3':
          boF3.Value = 1;
          break;
        case '4':
          boF4.Value = 1;
          break;
        case '5':
          boF5.Value = 1;
          break;
        case '6':
          boF6.Value = 1;
          break;
        case '7':
          boF7.Value = 1;
          break;
        case '8':
          boF8.Value = 1;
          break;
        case '9':
          boF9.Value = 1;
          break;
        case 'A':
          boF10.Value = 1;
          break;
        case 'B':
          boF11.Value = 1;
          break;
        case 'D':
          boF12.Value = 1;
          break;
        case 'e':
          boEmerg.Value = 1;
          break;
        case 's':
          boServo.Value = 1;
          break;
        case 'f':
          boSlowFast.Value = 1;
          break;
        case 'x':
          boX.Value = 1;
          break;
        case 'y':
          boY.Value = 1;
          break;
        case 'z':
          boZ.Value = 1;
          break;
        case 'r':
          boC.Value = 1;
          break;
        case 't':
          boSX.Value = 1;
          break;
        case 'u':
          boSY.Value = 1;
          break;
        case 'v':
          boSZ.Value = 1;
          break;
        case 'w':
          boSC.Value = 1;
          break;
      }
    }
    #endregion

    private void BtnSend_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      // The raw reply is shown as received and the count is ignored, so an empty reply also clears
      // the output box.
      int cnt = TalkCmc.HandTerminal.Send(tbHT400Input.Text, ref reply);
      tbHT400Output.Text = reply;
    }

    private bool IsBitSet(byte b, int pos) {
      // Tests a single bit: pos 3 uses mask 8, so the byte 0x28 returns true and 0x20 returns
      // false.
      return (b & (1 << pos)) != 0;
    }

    private void btnReset_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      int cnt = TalkCmc.HandTerminal.Send(":$RS00", ref reply);
      // Indicators are zeroed and the terminal is re-read so the display reflects its state after
      // the reset.
      ClearKeys(true);
      this.ReadHT();
    }

    private void btnResetHT400_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      int cnt = TalkCmc.HandTerminal.Send(":$RSWE", ref reply);
      ClearKeys(true);
      this.ReadHT();
    }

    private void btnResetEaglePad_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      int cnt = TalkCmc.HandTerminal.Send(":$RSPE", ref reply);
      ClearKeys(true);
      this.ReadHT();
    }

    private void btnSwapXY_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      int cnt = TalkCmc.HandTerminal.Send(":$YAA", ref reply);
      // No re-read follows, so the indicators stay at zero until the next event or read.
      ClearKeys(true);
    }

    private void btnResetXY_Click(object sender, EventArgs e) {
      string reply = string.Empty;
      int cnt = TalkCmc.HandTerminal.Send(":$Y01", ref reply);
      ClearKeys(true);
    }
    private void btnConnectionDiagram_Click(object sender, EventArgs e) {
      // Opens the help file at the "Hand Terminal" keyword index entry. This button is visible
      // only after a failed read.
      Help.ShowHelp(this, helpFilePath, HelpNavigator.KeywordIndex, "Hand Terminal");
    }
  }
}
