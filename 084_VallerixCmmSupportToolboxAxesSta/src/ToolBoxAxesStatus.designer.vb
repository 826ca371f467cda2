Partial Class ToolBoxAxesStatus
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelFeX = New System.Windows.Forms.Label()
        Me.LabelFeY = New System.Windows.Forms.Label()
        Me.LabelFeZ = New System.Windows.Forms.Label()
        Me.LabelFeR = New System.Windows.Forms.Label()
        Me.LabelFeD = New System.Windows.Forms.Label()
        Me.LabelFeE = New System.Windows.Forms.Label()
        Me.LabelFeRu = New System.Windows.Forms.Label()
        Me.LabelFeZu = New System.Windows.Forms.Label()
        Me.LabelFeYu = New System.Windows.Forms.Label()
        Me.LabelFeXu = New System.Windows.Forms.Label()
        Me.LabelFeM12u = New System.Windows.Forms.Label()
        Me.LabelFeM12 = New System.Windows.Forms.Label()
        Me.LabelFeM11u = New System.Windows.Forms.Label()
        Me.LabelFeM11 = New System.Windows.Forms.Label()
        Me.LabelFeEu = New System.Windows.Forms.Label()
        Me.LabelFeDu = New System.Windows.Forms.Label()
        Me.LabelApRu = New System.Windows.Forms.Label()
        Me.LabelApZu = New System.Windows.Forms.Label()
        Me.LabelApYu = New System.Windows.Forms.Label()
        Me.LabelApXu = New System.Windows.Forms.Label()
        Me.LabelApX = New System.Windows.Forms.Label()
        Me.LabelApY = New System.Windows.Forms.Label()
        Me.LabelApZ = New System.Windows.Forms.Label()
        Me.LabelApR = New System.Windows.Forms.Label()
        Me.LabelApM12u = New System.Windows.Forms.Label()
        Me.LabelApM12 = New System.Windows.Forms.Label()
        Me.LabelApM11u = New System.Windows.Forms.Label()
        Me.LabelApM11 = New System.Windows.Forms.Label()
        Me.LabelApEu = New System.Windows.Forms.Label()
        Me.LabelApDu = New System.Windows.Forms.Label()
        Me.LabelApE = New System.Windows.Forms.Label()
        Me.LabelApD = New System.Windows.Forms.Label()
        Me.LabelApEn = New System.Windows.Forms.CheckBox()
        Me.LabelApDn = New System.Windows.Forms.CheckBox()
        Me.LabelApRn = New System.Windows.Forms.CheckBox()
        Me.LabelApZn = New System.Windows.Forms.CheckBox()
        Me.LabelApYn = New System.Windows.Forms.CheckBox()
        Me.LabelApXn = New System.Windows.Forms.CheckBox()
        Me.LabelVx = New System.Windows.Forms.Label()
        Me.LabelVy = New System.Windows.Forms.Label()
        Me.LabelVz = New System.Windows.Forms.Label()
        Me.LabelVr = New System.Windows.Forms.Label()
        Me.LabelVRu = New System.Windows.Forms.Label()
        Me.LabelVZu = New System.Windows.Forms.Label()
        Me.LabelVYu = New System.Windows.Forms.Label()
        Me.LabelVXu = New System.Windows.Forms.Label()
        Me.LabelVm12 = New System.Windows.Forms.Label()
        Me.LabelVm12u = New System.Windows.Forms.Label()
        Me.LabelVm11 = New System.Windows.Forms.Label()
        Me.LabelVm11u = New System.Windows.Forms.Label()
        Me.LabelVe = New System.Windows.Forms.Label()
        Me.LabelVd = New System.Windows.Forms.Label()
        Me.LabelVEu = New System.Windows.Forms.Label()
        Me.LabelVDu = New System.Windows.Forms.Label()
        Me.tps = New Vallerix.Cmm.Support.Toolbox.Plot.ToolBoxPlotStatus()
        Me.LabelApM12n = New System.Windows.Forms.CheckBox()
        Me.LabelApM11n = New System.Windows.Forms.CheckBox()
        Me.LabelApRu2 = New System.Windows.Forms.Label()
        Me.LabelApZu2 = New System.Windows.Forms.Label()
        Me.LabelApYu2 = New System.Windows.Forms.Label()
        Me.LabelApXu2 = New System.Windows.Forms.Label()
        Me.LabelApXuncomp = New System.Windows.Forms.Label()
        Me.LabelApYuncomp = New System.Windows.Forms.Label()
        Me.LabelApZuncomp = New System.Windows.Forms.Label()
        Me.LabelApRuncomp = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpHeader = New System.Windows.Forms.FlowLayoutPanel()
        Me.LabelAxis = New System.Windows.Forms.Label()
        Me.LabelPosition = New System.Windows.Forms.Label()
        Me.LabelVelocity = New System.Windows.Forms.Label()
        Me.LabelFE = New System.Windows.Forms.Label()
        Me.flpSeparator = New System.Windows.Forms.FlowLayoutPanel()
        Me.LabelSeparatorAxis = New System.Windows.Forms.Label()
        Me.LabelSeparatorPosition = New System.Windows.Forms.Label()
        Me.LabelSeparatorVelocity = New System.Windows.Forms.Label()
        Me.LabelSeparatorFELabelSeparatorFE = New System.Windows.Forms.Label()
        Me.flpX = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpXPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpXVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpXFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpY = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpYPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpYVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpYFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpZ = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpZPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpZVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpZFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.LabelPositionUncomp = New System.Windows.Forms.Label()
        Me.LabelSeparatorPositionUncomp = New System.Windows.Forms.Label()
        Me.flpXPosUncomp = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpYPosUncomp = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpZPosUncomp = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpR = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpRPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpRVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpRFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpRPosUncomp = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpD = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpDPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpDVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpDFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpEPos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpEVel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpEFE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM11 = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM11Pos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM11Vel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM11FE = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM12 = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM12Pos = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM12Vel = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpM12FE = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlMain.SuspendLayout()
        Me.flpHeader.SuspendLayout()
        Me.flpSeparator.SuspendLayout()
        Me.flpX.SuspendLayout()
        Me.flpXPos.SuspendLayout()
        Me.flpXVel.SuspendLayout()
        Me.flpXFE.SuspendLayout()
        Me.flpY.SuspendLayout()
        Me.flpYPos.SuspendLayout()
        Me.flpYVel.SuspendLayout()
        Me.flpYFE.SuspendLayout()
        Me.flpZ.SuspendLayout()
        Me.flpZPos.SuspendLayout()
        Me.flpZVel.SuspendLayout()
        Me.flpZFE.SuspendLayout()
        Me.flpXPosUncomp.SuspendLayout()
        Me.flpYPosUncomp.SuspendLayout()
        Me.flpZPosUncomp.SuspendLayout()
        Me.flpR.SuspendLayout()
        Me.flpRPos.SuspendLayout()
        Me.flpRVel.SuspendLayout()
        Me.flpRFE.SuspendLayout()
        Me.flpRPosUncomp.SuspendLayout()
        Me.flpD.SuspendLayout()
        Me.flpDPos.SuspendLayout()
        Me.flpDVel.SuspendLayout()
        Me.flpDFE.SuspendLayout()
        Me.flpE.SuspendLayout()
        Me.flpEPos.SuspendLayout()
        Me.flpEVel.SuspendLayout()
        Me.flpEFE.SuspendLayout()
        Me.flpM11.SuspendLayout()
        Me.flpM11Pos.SuspendLayout()
        Me.flpM11Vel.SuspendLayout()
        Me.flpM11FE.SuspendLayout()
        Me.flpM12.SuspendLayout()
        Me.flpM12Pos.SuspendLayout()
        Me.flpM12Vel.SuspendLayout()
        Me.flpM12FE.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelFeX
        '
        Me.LabelFeX.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeX.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeX.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeX.Name = "LabelFeX"
        Me.LabelFeX.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeX.TabIndex = 0
        Me.LabelFeX.Text = "0"
        Me.LabelFeX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeY
        '
        Me.LabelFeY.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeY.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeY.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeY.Name = "LabelFeY"
        Me.LabelFeY.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeY.TabIndex = 0
        Me.LabelFeY.Text = "0"
        Me.LabelFeY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeZ
        '
        Me.LabelFeZ.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeZ.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeZ.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeZ.Name = "LabelFeZ"
        Me.LabelFeZ.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeZ.TabIndex = 0
        Me.LabelFeZ.Text = "0"
        Me.LabelFeZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeR
        '
        Me.LabelFeR.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeR.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeR.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeR.Name = "LabelFeR"
        Me.LabelFeR.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeR.TabIndex = 0
        Me.LabelFeR.Text = "0"
        Me.LabelFeR.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeD
        '
        Me.LabelFeD.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeD.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeD.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeD.Name = "LabelFeD"
        Me.LabelFeD.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeD.TabIndex = 0
        Me.LabelFeD.Text = "0"
        Me.LabelFeD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeE
        '
        Me.LabelFeE.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeE.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeE.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeE.Name = "LabelFeE"
        Me.LabelFeE.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeE.TabIndex = 0
        Me.LabelFeE.Text = "0"
        Me.LabelFeE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeRu
        '
        Me.LabelFeRu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeRu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeRu.Name = "LabelFeRu"
        Me.LabelFeRu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeRu.TabIndex = 22
        Me.LabelFeRu.Text = "cts"
        Me.LabelFeRu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeZu
        '
        Me.LabelFeZu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeZu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeZu.Name = "LabelFeZu"
        Me.LabelFeZu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeZu.TabIndex = 21
        Me.LabelFeZu.Text = "cts"
        Me.LabelFeZu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeYu
        '
        Me.LabelFeYu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeYu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeYu.Name = "LabelFeYu"
        Me.LabelFeYu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeYu.TabIndex = 20
        Me.LabelFeYu.Text = "cts"
        Me.LabelFeYu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeXu
        '
        Me.LabelFeXu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeXu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeXu.Name = "LabelFeXu"
        Me.LabelFeXu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeXu.TabIndex = 19
        Me.LabelFeXu.Text = "cts"
        Me.LabelFeXu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeM12u
        '
        Me.LabelFeM12u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeM12u.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeM12u.Name = "LabelFeM12u"
        Me.LabelFeM12u.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeM12u.TabIndex = 28
        Me.LabelFeM12u.Text = "cts"
        Me.LabelFeM12u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeM12
        '
        Me.LabelFeM12.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeM12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeM12.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeM12.Name = "LabelFeM12"
        Me.LabelFeM12.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeM12.TabIndex = 27
        Me.LabelFeM12.Text = "0"
        Me.LabelFeM12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeM11u
        '
        Me.LabelFeM11u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeM11u.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeM11u.Name = "LabelFeM11u"
        Me.LabelFeM11u.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeM11u.TabIndex = 26
        Me.LabelFeM11u.Text = "cts"
        Me.LabelFeM11u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeM11
        '
        Me.LabelFeM11.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeM11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFeM11.Location = New System.Drawing.Point(3, 0)
        Me.LabelFeM11.Name = "LabelFeM11"
        Me.LabelFeM11.Size = New System.Drawing.Size(115, 23)
        Me.LabelFeM11.TabIndex = 25
        Me.LabelFeM11.Text = "0"
        Me.LabelFeM11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFeEu
        '
        Me.LabelFeEu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeEu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeEu.Name = "LabelFeEu"
        Me.LabelFeEu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeEu.TabIndex = 24
        Me.LabelFeEu.Text = "cts"
        Me.LabelFeEu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFeDu
        '
        Me.LabelFeDu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelFeDu.Location = New System.Drawing.Point(124, 0)
        Me.LabelFeDu.Name = "LabelFeDu"
        Me.LabelFeDu.Size = New System.Drawing.Size(35, 23)
        Me.LabelFeDu.TabIndex = 23
        Me.LabelFeDu.Text = "cts"
        Me.LabelFeDu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApRu
        '
        Me.LabelApRu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApRu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApRu.Name = "LabelApRu"
        Me.LabelApRu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApRu.TabIndex = 10
        Me.LabelApRu.Text = "mm"
        Me.LabelApRu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApZu
        '
        Me.LabelApZu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApZu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApZu.Name = "LabelApZu"
        Me.LabelApZu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApZu.TabIndex = 9
        Me.LabelApZu.Text = "mm"
        Me.LabelApZu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApYu
        '
        Me.LabelApYu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApYu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApYu.Name = "LabelApYu"
        Me.LabelApYu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApYu.TabIndex = 8
        Me.LabelApYu.Text = "mm"
        Me.LabelApYu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApXu
        '
        Me.LabelApXu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApXu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApXu.Name = "LabelApXu"
        Me.LabelApXu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApXu.TabIndex = 7
        Me.LabelApXu.Text = "mm"
        Me.LabelApXu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApX
        '
        Me.LabelApX.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApX.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApX.Location = New System.Drawing.Point(3, 0)
        Me.LabelApX.Name = "LabelApX"
        Me.LabelApX.Size = New System.Drawing.Size(115, 23)
        Me.LabelApX.TabIndex = 0
        Me.LabelApX.Text = "0"
        Me.LabelApX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApY
        '
        Me.LabelApY.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApY.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApY.Location = New System.Drawing.Point(3, 0)
        Me.LabelApY.Name = "LabelApY"
        Me.LabelApY.Size = New System.Drawing.Size(115, 23)
        Me.LabelApY.TabIndex = 0
        Me.LabelApY.Text = "0"
        Me.LabelApY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApZ
        '
        Me.LabelApZ.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApZ.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApZ.Location = New System.Drawing.Point(3, 0)
        Me.LabelApZ.Name = "LabelApZ"
        Me.LabelApZ.Size = New System.Drawing.Size(115, 23)
        Me.LabelApZ.TabIndex = 0
        Me.LabelApZ.Text = "0"
        Me.LabelApZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApR
        '
        Me.LabelApR.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApR.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApR.Location = New System.Drawing.Point(3, 0)
        Me.LabelApR.Name = "LabelApR"
        Me.LabelApR.Size = New System.Drawing.Size(115, 23)
        Me.LabelApR.TabIndex = 0
        Me.LabelApR.Text = "0"
        Me.LabelApR.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApM12u
        '
        Me.LabelApM12u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApM12u.Location = New System.Drawing.Point(124, 0)
        Me.LabelApM12u.Name = "LabelApM12u"
        Me.LabelApM12u.Size = New System.Drawing.Size(35, 23)
        Me.LabelApM12u.TabIndex = 16
        Me.LabelApM12u.Text = "mm"
        Me.LabelApM12u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApM12
        '
        Me.LabelApM12.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApM12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApM12.Location = New System.Drawing.Point(3, 0)
        Me.LabelApM12.Name = "LabelApM12"
        Me.LabelApM12.Size = New System.Drawing.Size(115, 23)
        Me.LabelApM12.TabIndex = 15
        Me.LabelApM12.Text = "0"
        Me.LabelApM12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApM11u
        '
        Me.LabelApM11u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApM11u.Location = New System.Drawing.Point(124, 0)
        Me.LabelApM11u.Name = "LabelApM11u"
        Me.LabelApM11u.Size = New System.Drawing.Size(35, 23)
        Me.LabelApM11u.TabIndex = 14
        Me.LabelApM11u.Text = "mm"
        Me.LabelApM11u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApM11
        '
        Me.LabelApM11.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApM11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApM11.Location = New System.Drawing.Point(3, 0)
        Me.LabelApM11.Name = "LabelApM11"
        Me.LabelApM11.Size = New System.Drawing.Size(115, 23)
        Me.LabelApM11.TabIndex = 13
        Me.LabelApM11.Text = "0"
        Me.LabelApM11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApEu
        '
        Me.LabelApEu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApEu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApEu.Name = "LabelApEu"
        Me.LabelApEu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApEu.TabIndex = 12
        Me.LabelApEu.Text = "mm"
        Me.LabelApEu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApDu
        '
        Me.LabelApDu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApDu.Location = New System.Drawing.Point(124, 0)
        Me.LabelApDu.Name = "LabelApDu"
        Me.LabelApDu.Size = New System.Drawing.Size(35, 23)
        Me.LabelApDu.TabIndex = 11
        Me.LabelApDu.Text = "mm"
        Me.LabelApDu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApE
        '
        Me.LabelApE.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApE.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApE.Location = New System.Drawing.Point(3, 0)
        Me.LabelApE.Name = "LabelApE"
        Me.LabelApE.Size = New System.Drawing.Size(115, 23)
        Me.LabelApE.TabIndex = 0
        Me.LabelApE.Text = "0"
        Me.LabelApE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApD
        '
        Me.LabelApD.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApD.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApD.Location = New System.Drawing.Point(3, 0)
        Me.LabelApD.Name = "LabelApD"
        Me.LabelApD.Size = New System.Drawing.Size(115, 23)
        Me.LabelApD.TabIndex = 0
        Me.LabelApD.Text = "0"
        Me.LabelApD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApEn
        '
        Me.LabelApEn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApEn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApEn.Name = "LabelApEn"
        Me.LabelApEn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApEn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApEn.TabIndex = 6
        Me.LabelApEn.Text = "E:"
        '
        'LabelApDn
        '
        Me.LabelApDn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApDn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApDn.Name = "LabelApDn"
        Me.LabelApDn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApDn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApDn.TabIndex = 5
        Me.LabelApDn.Text = "D:"
        '
        'LabelApRn
        '
        Me.LabelApRn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApRn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApRn.Name = "LabelApRn"
        Me.LabelApRn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApRn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApRn.TabIndex = 4
        Me.LabelApRn.Text = "R:"
        '
        'LabelApZn
        '
        Me.LabelApZn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApZn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApZn.Name = "LabelApZn"
        Me.LabelApZn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApZn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApZn.TabIndex = 3
        Me.LabelApZn.Text = "Z:"
        '
        'LabelApYn
        '
        Me.LabelApYn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApYn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApYn.Name = "LabelApYn"
        Me.LabelApYn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApYn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApYn.TabIndex = 2
        Me.LabelApYn.Text = "Y:"
        '
        'LabelApXn
        '
        Me.LabelApXn.Location = New System.Drawing.Point(0, 0)
        Me.LabelApXn.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApXn.Name = "LabelApXn"
        Me.LabelApXn.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApXn.Size = New System.Drawing.Size(93, 23)
        Me.LabelApXn.TabIndex = 1
        Me.LabelApXn.Text = "X:"
        '
        'LabelVx
        '
        Me.LabelVx.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVx.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVx.Location = New System.Drawing.Point(3, 0)
        Me.LabelVx.Name = "LabelVx"
        Me.LabelVx.Size = New System.Drawing.Size(115, 23)
        Me.LabelVx.TabIndex = 0
        Me.LabelVx.Text = "0"
        Me.LabelVx.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVy
        '
        Me.LabelVy.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVy.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVy.Location = New System.Drawing.Point(3, 0)
        Me.LabelVy.Name = "LabelVy"
        Me.LabelVy.Size = New System.Drawing.Size(115, 23)
        Me.LabelVy.TabIndex = 0
        Me.LabelVy.Text = "0"
        Me.LabelVy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVz
        '
        Me.LabelVz.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVz.Location = New System.Drawing.Point(3, 0)
        Me.LabelVz.Name = "LabelVz"
        Me.LabelVz.Size = New System.Drawing.Size(115, 23)
        Me.LabelVz.TabIndex = 0
        Me.LabelVz.Text = "0"
        Me.LabelVz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVr
        '
        Me.LabelVr.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVr.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVr.Location = New System.Drawing.Point(3, 0)
        Me.LabelVr.Name = "LabelVr"
        Me.LabelVr.Size = New System.Drawing.Size(115, 23)
        Me.LabelVr.TabIndex = 0
        Me.LabelVr.Text = "0"
        Me.LabelVr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVRu
        '
        Me.LabelVRu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVRu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVRu.Name = "LabelVRu"
        Me.LabelVRu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVRu.TabIndex = 16
        Me.LabelVRu.Text = "mm/s"
        Me.LabelVRu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVZu
        '
        Me.LabelVZu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVZu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVZu.Name = "LabelVZu"
        Me.LabelVZu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVZu.TabIndex = 15
        Me.LabelVZu.Text = "mm/s"
        Me.LabelVZu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVYu
        '
        Me.LabelVYu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVYu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVYu.Name = "LabelVYu"
        Me.LabelVYu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVYu.TabIndex = 14
        Me.LabelVYu.Text = "mm/s"
        Me.LabelVYu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVXu
        '
        Me.LabelVXu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVXu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVXu.Name = "LabelVXu"
        Me.LabelVXu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVXu.TabIndex = 13
        Me.LabelVXu.Text = "mm/s"
        Me.LabelVXu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVm12
        '
        Me.LabelVm12.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVm12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVm12.Location = New System.Drawing.Point(3, 0)
        Me.LabelVm12.Name = "LabelVm12"
        Me.LabelVm12.Size = New System.Drawing.Size(115, 23)
        Me.LabelVm12.TabIndex = 21
        Me.LabelVm12.Text = "0"
        Me.LabelVm12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVm12u
        '
        Me.LabelVm12u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVm12u.Location = New System.Drawing.Point(124, 0)
        Me.LabelVm12u.Name = "LabelVm12u"
        Me.LabelVm12u.Size = New System.Drawing.Size(37, 23)
        Me.LabelVm12u.TabIndex = 22
        Me.LabelVm12u.Text = "mm/s"
        Me.LabelVm12u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVm11
        '
        Me.LabelVm11.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVm11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVm11.Location = New System.Drawing.Point(3, 0)
        Me.LabelVm11.Name = "LabelVm11"
        Me.LabelVm11.Size = New System.Drawing.Size(115, 23)
        Me.LabelVm11.TabIndex = 19
        Me.LabelVm11.Text = "0"
        Me.LabelVm11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVm11u
        '
        Me.LabelVm11u.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVm11u.Location = New System.Drawing.Point(124, 0)
        Me.LabelVm11u.Name = "LabelVm11u"
        Me.LabelVm11u.Size = New System.Drawing.Size(37, 23)
        Me.LabelVm11u.TabIndex = 20
        Me.LabelVm11u.Text = "mm/s"
        Me.LabelVm11u.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVe
        '
        Me.LabelVe.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVe.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVe.Location = New System.Drawing.Point(3, 0)
        Me.LabelVe.Name = "LabelVe"
        Me.LabelVe.Size = New System.Drawing.Size(115, 23)
        Me.LabelVe.TabIndex = 0
        Me.LabelVe.Text = "0"
        Me.LabelVe.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVd
        '
        Me.LabelVd.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVd.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVd.Location = New System.Drawing.Point(3, 0)
        Me.LabelVd.Name = "LabelVd"
        Me.LabelVd.Size = New System.Drawing.Size(115, 23)
        Me.LabelVd.TabIndex = 0
        Me.LabelVd.Text = "0"
        Me.LabelVd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelVEu
        '
        Me.LabelVEu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVEu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVEu.Name = "LabelVEu"
        Me.LabelVEu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVEu.TabIndex = 18
        Me.LabelVEu.Text = "mm/s"
        Me.LabelVEu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVDu
        '
        Me.LabelVDu.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelVDu.Location = New System.Drawing.Point(124, 0)
        Me.LabelVDu.Name = "LabelVDu"
        Me.LabelVDu.Size = New System.Drawing.Size(37, 23)
        Me.LabelVDu.TabIndex = 17
        Me.LabelVDu.Text = "mm/s"
        Me.LabelVDu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tps
        '
        Me.tps.Location = New System.Drawing.Point(4, -14)
        Me.tps.Name = "tps"
        Me.tps.Size = New System.Drawing.Size(27, 41)
        Me.tps.TabIndex = 8
        '
        'LabelApM12n
        '
        Me.LabelApM12n.Location = New System.Drawing.Point(0, 0)
        Me.LabelApM12n.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApM12n.Name = "LabelApM12n"
        Me.LabelApM12n.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApM12n.Size = New System.Drawing.Size(93, 23)
        Me.LabelApM12n.TabIndex = 10
        Me.LabelApM12n.Text = "M12:"
        '
        'LabelApM11n
        '
        Me.LabelApM11n.Location = New System.Drawing.Point(0, 0)
        Me.LabelApM11n.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelApM11n.Name = "LabelApM11n"
        Me.LabelApM11n.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.LabelApM11n.Size = New System.Drawing.Size(93, 23)
        Me.LabelApM11n.TabIndex = 9
        Me.LabelApM11n.Text = "M11:"
        '
        'LabelApRu2
        '
        Me.LabelApRu2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApRu2.Location = New System.Drawing.Point(124, 0)
        Me.LabelApRu2.Name = "LabelApRu2"
        Me.LabelApRu2.Size = New System.Drawing.Size(35, 23)
        Me.LabelApRu2.TabIndex = 10
        Me.LabelApRu2.Text = "mm"
        Me.LabelApRu2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApZu2
        '
        Me.LabelApZu2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApZu2.Location = New System.Drawing.Point(124, 0)
        Me.LabelApZu2.Name = "LabelApZu2"
        Me.LabelApZu2.Size = New System.Drawing.Size(35, 23)
        Me.LabelApZu2.TabIndex = 9
        Me.LabelApZu2.Text = "mm"
        Me.LabelApZu2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApYu2
        '
        Me.LabelApYu2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApYu2.Location = New System.Drawing.Point(124, 0)
        Me.LabelApYu2.Name = "LabelApYu2"
        Me.LabelApYu2.Size = New System.Drawing.Size(35, 23)
        Me.LabelApYu2.TabIndex = 8
        Me.LabelApYu2.Text = "mm"
        Me.LabelApYu2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApXu2
        '
        Me.LabelApXu2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApXu2.Location = New System.Drawing.Point(124, 0)
        Me.LabelApXu2.Name = "LabelApXu2"
        Me.LabelApXu2.Size = New System.Drawing.Size(35, 23)
        Me.LabelApXu2.TabIndex = 7
        Me.LabelApXu2.Text = "mm"
        Me.LabelApXu2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelApXuncomp
        '
        Me.LabelApXuncomp.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApXuncomp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApXuncomp.Location = New System.Drawing.Point(3, 0)
        Me.LabelApXuncomp.Name = "LabelApXuncomp"
        Me.LabelApXuncomp.Size = New System.Drawing.Size(115, 23)
        Me.LabelApXuncomp.TabIndex = 0
        Me.LabelApXuncomp.Text = "0"
        Me.LabelApXuncomp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApYuncomp
        '
        Me.LabelApYuncomp.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApYuncomp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApYuncomp.Location = New System.Drawing.Point(3, 0)
        Me.LabelApYuncomp.Name = "LabelApYuncomp"
        Me.LabelApYuncomp.Size = New System.Drawing.Size(115, 23)
        Me.LabelApYuncomp.TabIndex = 0
        Me.LabelApYuncomp.Text = "0"
        Me.LabelApYuncomp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApZuncomp
        '
        Me.LabelApZuncomp.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApZuncomp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApZuncomp.Location = New System.Drawing.Point(3, 0)
        Me.LabelApZuncomp.Name = "LabelApZuncomp"
        Me.LabelApZuncomp.Size = New System.Drawing.Size(115, 23)
        Me.LabelApZuncomp.TabIndex = 0
        Me.LabelApZuncomp.Text = "0"
        Me.LabelApZuncomp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelApRuncomp
        '
        Me.LabelApRuncomp.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelApRuncomp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApRuncomp.Location = New System.Drawing.Point(3, 0)
        Me.LabelApRuncomp.Name = "LabelApRuncomp"
        Me.LabelApRuncomp.Size = New System.Drawing.Size(115, 23)
        Me.LabelApRuncomp.TabIndex = 0
        Me.LabelApRuncomp.Text = "0"
        Me.LabelApRuncomp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlMain
        '
        Me.pnlMain.AutoSize = True
        Me.pnlMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlMain.Controls.Add(Me.flpHeader)
        Me.pnlMain.Controls.Add(Me.flpSeparator)
        Me.pnlMain.Controls.Add(Me.flpX)
        Me.pnlMain.Controls.Add(Me.flpY)
        Me.pnlMain.Controls.Add(Me.flpZ)
        Me.pnlMain.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlMain.Location = New System.Drawing.Point(4, 33)
        Me.pnlMain.MinimumSize = New System.Drawing.Size(100, 100)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(591, 100)
        Me.pnlMain.TabIndex = 13
        '
        'flpHeader
        '
        Me.flpHeader.AutoSize = True
        Me.flpHeader.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpHeader.Controls.Add(Me.LabelAxis)
        Me.flpHeader.Controls.Add(Me.LabelPosition)
        Me.flpHeader.Controls.Add(Me.LabelVelocity)
        Me.flpHeader.Controls.Add(Me.LabelFE)
        Me.flpHeader.Location = New System.Drawing.Point(0, 0)
        Me.flpHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.flpHeader.Name = "flpHeader"
        Me.flpHeader.Size = New System.Drawing.Size(585, 23)
        Me.flpHeader.TabIndex = 14
        '
        'LabelAxis
        '
        Me.LabelAxis.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelAxis.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAxis.Location = New System.Drawing.Point(3, 0)
        Me.LabelAxis.Name = "LabelAxis"
        Me.LabelAxis.Size = New System.Drawing.Size(87, 23)
        Me.LabelAxis.TabIndex = 14
        Me.LabelAxis.Text = "Axis"
        Me.LabelAxis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelPosition
        '
        Me.LabelPosition.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPosition.Location = New System.Drawing.Point(96, 0)
        Me.LabelPosition.Name = "LabelPosition"
        Me.LabelPosition.Size = New System.Drawing.Size(158, 23)
        Me.LabelPosition.TabIndex = 16
        Me.LabelPosition.Text = "Position"
        Me.LabelPosition.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelVelocity
        '
        Me.LabelVelocity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelVelocity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVelocity.Location = New System.Drawing.Point(260, 0)
        Me.LabelVelocity.Name = "LabelVelocity"
        Me.LabelVelocity.Size = New System.Drawing.Size(158, 23)
        Me.LabelVelocity.TabIndex = 17
        Me.LabelVelocity.Text = "Velocity"
        Me.LabelVelocity.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelFE
        '
        Me.LabelFE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelFE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFE.Location = New System.Drawing.Point(424, 0)
        Me.LabelFE.Name = "LabelFE"
        Me.LabelFE.Size = New System.Drawing.Size(158, 23)
        Me.LabelFE.TabIndex = 18
        Me.LabelFE.Text = "Following Error"
        Me.LabelFE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'flpSeparator
        '
        Me.flpSeparator.AutoSize = True
        Me.flpSeparator.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpSeparator.Controls.Add(Me.LabelSeparatorAxis)
        Me.flpSeparator.Controls.Add(Me.LabelSeparatorPosition)
        Me.flpSeparator.Controls.Add(Me.LabelSeparatorVelocity)
        Me.flpSeparator.Controls.Add(Me.LabelSeparatorFELabelSeparatorFE)
        Me.flpSeparator.Location = New System.Drawing.Point(3, 26)
        Me.flpSeparator.Name = "flpSeparator"
        Me.flpSeparator.Size = New System.Drawing.Size(585, 2)
        Me.flpSeparator.TabIndex = 24
        '
        'LabelSeparatorAxis
        '
        Me.LabelSeparatorAxis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSeparatorAxis.Location = New System.Drawing.Point(3, 0)
        Me.LabelSeparatorAxis.Name = "LabelSeparatorAxis"
        Me.LabelSeparatorAxis.Size = New System.Drawing.Size(87, 2)
        Me.LabelSeparatorAxis.TabIndex = 15
        '
        'LabelSeparatorPosition
        '
        Me.LabelSeparatorPosition.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSeparatorPosition.Location = New System.Drawing.Point(96, 0)
        Me.LabelSeparatorPosition.Name = "LabelSeparatorPosition"
        Me.LabelSeparatorPosition.Size = New System.Drawing.Size(158, 2)
        Me.LabelSeparatorPosition.TabIndex = 20
        '
        'LabelSeparatorVelocity
        '
        Me.LabelSeparatorVelocity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSeparatorVelocity.Location = New System.Drawing.Point(260, 0)
        Me.LabelSeparatorVelocity.Name = "LabelSeparatorVelocity"
        Me.LabelSeparatorVelocity.Size = New System.Drawing.Size(158, 2)
        Me.LabelSeparatorVelocity.TabIndex = 21
        '
        'LabelSeparatorFELabelSeparatorFE
        '
        Me.LabelSeparatorFELabelSeparatorFE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSeparatorFELabelSeparatorFE.Location = New System.Drawing.Point(424, 0)
        Me.LabelSeparatorFELabelSeparatorFE.Name = "LabelSeparatorFELabelSeparatorFE"
        Me.LabelSeparatorFELabelSeparatorFE.Size = New System.Drawing.Size(158, 2)
        Me.LabelSeparatorFELabelSeparatorFE.TabIndex = 22
        '
        'flpX
        '
        Me.flpX.AutoSize = True
        Me.flpX.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpX.Controls.Add(Me.LabelApXn)
        Me.flpX.Controls.Add(Me.flpXPos)
        Me.flpX.Controls.Add(Me.flpXVel)
        Me.flpX.Controls.Add(Me.flpXFE)
        Me.flpX.Location = New System.Drawing.Point(0, 31)
        Me.flpX.Margin = New System.Windows.Forms.Padding(0)
        Me.flpX.Name = "flpX"
        Me.flpX.Size = New System.Drawing.Size(585, 23)
        Me.flpX.TabIndex = 14
        '
        'flpXPos
        '
        Me.flpXPos.Controls.Add(Me.LabelApX)
        Me.flpXPos.Controls.Add(Me.LabelApXu)
        Me.flpXPos.Location = New System.Drawing.Point(93, 0)
        Me.flpXPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpXPos.Name = "flpXPos"
        Me.flpXPos.Size = New System.Drawing.Size(164, 23)
        Me.flpXPos.TabIndex = 2
        '
        'flpXVel
        '
        Me.flpXVel.Controls.Add(Me.LabelVx)
        Me.flpXVel.Controls.Add(Me.LabelVXu)
        Me.flpXVel.Location = New System.Drawing.Point(257, 0)
        Me.flpXVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpXVel.Name = "flpXVel"
        Me.flpXVel.Size = New System.Drawing.Size(164, 23)
        Me.flpXVel.TabIndex = 3
        '
        'flpXFE
        '
        Me.flpXFE.Controls.Add(Me.LabelFeX)
        Me.flpXFE.Controls.Add(Me.LabelFeXu)
        Me.flpXFE.Location = New System.Drawing.Point(421, 0)
        Me.flpXFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpXFE.Name = "flpXFE"
        Me.flpXFE.Size = New System.Drawing.Size(164, 23)
        Me.flpXFE.TabIndex = 4
        '
        'flpY
        '
        Me.flpY.AutoSize = True
        Me.flpY.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpY.Controls.Add(Me.LabelApYn)
        Me.flpY.Controls.Add(Me.flpYPos)
        Me.flpY.Controls.Add(Me.flpYVel)
        Me.flpY.Controls.Add(Me.flpYFE)
        Me.flpY.Location = New System.Drawing.Point(0, 54)
        Me.flpY.Margin = New System.Windows.Forms.Padding(0)
        Me.flpY.Name = "flpY"
        Me.flpY.Size = New System.Drawing.Size(585, 23)
        Me.flpY.TabIndex = 14
        '
        'flpYPos
        '
        Me.flpYPos.Controls.Add(Me.LabelApY)
        Me.flpYPos.Controls.Add(Me.LabelApYu)
        Me.flpYPos.Location = New System.Drawing.Point(93, 0)
        Me.flpYPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpYPos.Name = "flpYPos"
        Me.flpYPos.Size = New System.Drawing.Size(164, 23)
        Me.flpYPos.TabIndex = 3
        '
        'flpYVel
        '
        Me.flpYVel.Controls.Add(Me.LabelVy)
        Me.flpYVel.Controls.Add(Me.LabelVYu)
        Me.flpYVel.Location = New System.Drawing.Point(257, 0)
        Me.flpYVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpYVel.Name = "flpYVel"
        Me.flpYVel.Size = New System.Drawing.Size(164, 23)
        Me.flpYVel.TabIndex = 4
        '
        'flpYFE
        '
        Me.flpYFE.Controls.Add(Me.LabelFeY)
        Me.flpYFE.Controls.Add(Me.LabelFeYu)
        Me.flpYFE.Location = New System.Drawing.Point(421, 0)
        Me.flpYFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpYFE.Name = "flpYFE"
        Me.flpYFE.Size = New System.Drawing.Size(164, 23)
        Me.flpYFE.TabIndex = 5
        '
        'flpZ
        '
        Me.flpZ.AutoSize = True
        Me.flpZ.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpZ.Controls.Add(Me.LabelApZn)
        Me.flpZ.Controls.Add(Me.flpZPos)
        Me.flpZ.Controls.Add(Me.flpZVel)
        Me.flpZ.Controls.Add(Me.flpZFE)
        Me.flpZ.Location = New System.Drawing.Point(0, 77)
        Me.flpZ.Margin = New System.Windows.Forms.Padding(0)
        Me.flpZ.Name = "flpZ"
        Me.flpZ.Size = New System.Drawing.Size(585, 23)
        Me.flpZ.TabIndex = 14
        '
        'flpZPos
        '
        Me.flpZPos.Controls.Add(Me.LabelApZ)
        Me.flpZPos.Controls.Add(Me.LabelApZu)
        Me.flpZPos.Location = New System.Drawing.Point(93, 0)
        Me.flpZPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpZPos.Name = "flpZPos"
        Me.flpZPos.Size = New System.Drawing.Size(164, 23)
        Me.flpZPos.TabIndex = 4
        '
        'flpZVel
        '
        Me.flpZVel.Controls.Add(Me.LabelVz)
        Me.flpZVel.Controls.Add(Me.LabelVZu)
        Me.flpZVel.Location = New System.Drawing.Point(257, 0)
        Me.flpZVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpZVel.Name = "flpZVel"
        Me.flpZVel.Size = New System.Drawing.Size(164, 23)
        Me.flpZVel.TabIndex = 5
        '
        'flpZFE
        '
        Me.flpZFE.Controls.Add(Me.LabelFeZ)
        Me.flpZFE.Controls.Add(Me.LabelFeZu)
        Me.flpZFE.Location = New System.Drawing.Point(421, 0)
        Me.flpZFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpZFE.Name = "flpZFE"
        Me.flpZFE.Size = New System.Drawing.Size(164, 23)
        Me.flpZFE.TabIndex = 6
        '
        'LabelPositionUncomp
        '
        Me.LabelPositionUncomp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelPositionUncomp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPositionUncomp.Location = New System.Drawing.Point(588, 0)
        Me.LabelPositionUncomp.Name = "LabelPositionUncomp"
        Me.LabelPositionUncomp.Size = New System.Drawing.Size(158, 23)
        Me.LabelPositionUncomp.TabIndex = 19
        Me.LabelPositionUncomp.Text = "Position (uncomp)"
        Me.LabelPositionUncomp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelSeparatorPositionUncomp
        '
        Me.LabelSeparatorPositionUncomp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelSeparatorPositionUncomp.Location = New System.Drawing.Point(588, 0)
        Me.LabelSeparatorPositionUncomp.Name = "LabelSeparatorPositionUncomp"
        Me.LabelSeparatorPositionUncomp.Size = New System.Drawing.Size(158, 2)
        Me.LabelSeparatorPositionUncomp.TabIndex = 23
        '
        'flpXPosUncomp
        '
        Me.flpXPosUncomp.Controls.Add(Me.LabelApXuncomp)
        Me.flpXPosUncomp.Controls.Add(Me.LabelApXu2)
        Me.flpXPosUncomp.Location = New System.Drawing.Point(585, 0)
        Me.flpXPosUncomp.Margin = New System.Windows.Forms.Padding(0)
        Me.flpXPosUncomp.Name = "flpXPosUncomp"
        Me.flpXPosUncomp.Size = New System.Drawing.Size(164, 23)
        Me.flpXPosUncomp.TabIndex = 5
        '
        'flpYPosUncomp
        '
        Me.flpYPosUncomp.Controls.Add(Me.LabelApYuncomp)
        Me.flpYPosUncomp.Controls.Add(Me.LabelApYu2)
        Me.flpYPosUncomp.Location = New System.Drawing.Point(585, 0)
        Me.flpYPosUncomp.Margin = New System.Windows.Forms.Padding(0)
        Me.flpYPosUncomp.Name = "flpYPosUncomp"
        Me.flpYPosUncomp.Size = New System.Drawing.Size(164, 23)
        Me.flpYPosUncomp.TabIndex = 6
        '
        'flpZPosUncomp
        '
        Me.flpZPosUncomp.Controls.Add(Me.LabelApZuncomp)
        Me.flpZPosUncomp.Controls.Add(Me.LabelApZu2)
        Me.flpZPosUncomp.Location = New System.Drawing.Point(585, 0)
        Me.flpZPosUncomp.Margin = New System.Windows.Forms.Padding(0)
        Me.flpZPosUncomp.Name = "flpZPosUncomp"
        Me.flpZPosUncomp.Size = New System.Drawing.Size(164, 23)
        Me.flpZPosUncomp.TabIndex = 7
        '
        'flpR
        '
        Me.flpR.AutoSize = True
        Me.flpR.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpR.Controls.Add(Me.LabelApRn)
        Me.flpR.Controls.Add(Me.flpRPos)
        Me.flpR.Controls.Add(Me.flpRVel)
        Me.flpR.Controls.Add(Me.flpRFE)
        Me.flpR.Location = New System.Drawing.Point(0, 100)
        Me.flpR.Margin = New System.Windows.Forms.Padding(0)
        Me.flpR.Name = "flpR"
        Me.flpR.Size = New System.Drawing.Size(749, 23)
        Me.flpR.TabIndex = 14
        '
        'flpRPos
        '
        Me.flpRPos.Controls.Add(Me.LabelApR)
        Me.flpRPos.Controls.Add(Me.LabelApRu)
        Me.flpRPos.Location = New System.Drawing.Point(93, 0)
        Me.flpRPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpRPos.Name = "flpRPos"
        Me.flpRPos.Size = New System.Drawing.Size(164, 23)
        Me.flpRPos.TabIndex = 5
        '
        'flpRVel
        '
        Me.flpRVel.Controls.Add(Me.LabelVr)
        Me.flpRVel.Controls.Add(Me.LabelVRu)
        Me.flpRVel.Location = New System.Drawing.Point(257, 0)
        Me.flpRVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpRVel.Name = "flpRVel"
        Me.flpRVel.Size = New System.Drawing.Size(164, 23)
        Me.flpRVel.TabIndex = 6
        '
        'flpRFE
        '
        Me.flpRFE.Controls.Add(Me.LabelFeR)
        Me.flpRFE.Controls.Add(Me.LabelFeRu)
        Me.flpRFE.Location = New System.Drawing.Point(421, 0)
        Me.flpRFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpRFE.Name = "flpRFE"
        Me.flpRFE.Size = New System.Drawing.Size(164, 23)
        Me.flpRFE.TabIndex = 7
        '
        'flpRPosUncomp
        '
        Me.flpRPosUncomp.Controls.Add(Me.LabelApRuncomp)
        Me.flpRPosUncomp.Controls.Add(Me.LabelApRu2)
        Me.flpRPosUncomp.Location = New System.Drawing.Point(585, 0)
        Me.flpRPosUncomp.Margin = New System.Windows.Forms.Padding(0)
        Me.flpRPosUncomp.Name = "flpRPosUncomp"
        Me.flpRPosUncomp.Size = New System.Drawing.Size(164, 23)
        Me.flpRPosUncomp.TabIndex = 8
        '
        'flpD
        '
        Me.flpD.AutoSize = True
        Me.flpD.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpD.Controls.Add(Me.LabelApDn)
        Me.flpD.Controls.Add(Me.flpDPos)
        Me.flpD.Controls.Add(Me.flpDVel)
        Me.flpD.Controls.Add(Me.flpDFE)
        Me.flpD.Location = New System.Drawing.Point(0, 123)
        Me.flpD.Margin = New System.Windows.Forms.Padding(0)
        Me.flpD.Name = "flpD"
        Me.flpD.Size = New System.Drawing.Size(585, 23)
        Me.flpD.TabIndex = 14
        '
        'flpDPos
        '
        Me.flpDPos.Controls.Add(Me.LabelApD)
        Me.flpDPos.Controls.Add(Me.LabelApDu)
        Me.flpDPos.Location = New System.Drawing.Point(93, 0)
        Me.flpDPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpDPos.Name = "flpDPos"
        Me.flpDPos.Size = New System.Drawing.Size(164, 23)
        Me.flpDPos.TabIndex = 6
        '
        'flpDVel
        '
        Me.flpDVel.Controls.Add(Me.LabelVd)
        Me.flpDVel.Controls.Add(Me.LabelVDu)
        Me.flpDVel.Location = New System.Drawing.Point(257, 0)
        Me.flpDVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpDVel.Name = "flpDVel"
        Me.flpDVel.Size = New System.Drawing.Size(164, 23)
        Me.flpDVel.TabIndex = 7
        '
        'flpDFE
        '
        Me.flpDFE.Controls.Add(Me.LabelFeD)
        Me.flpDFE.Controls.Add(Me.LabelFeDu)
        Me.flpDFE.Location = New System.Drawing.Point(421, 0)
        Me.flpDFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpDFE.Name = "flpDFE"
        Me.flpDFE.Size = New System.Drawing.Size(164, 23)
        Me.flpDFE.TabIndex = 8
        '
        'flpE
        '
        Me.flpE.AutoSize = True
        Me.flpE.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpE.Controls.Add(Me.LabelApEn)
        Me.flpE.Controls.Add(Me.flpEPos)
        Me.flpE.Controls.Add(Me.flpEVel)
        Me.flpE.Controls.Add(Me.flpEFE)
        Me.flpE.Location = New System.Drawing.Point(0, 146)
        Me.flpE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpE.Name = "flpE"
        Me.flpE.Size = New System.Drawing.Size(585, 23)
        Me.flpE.TabIndex = 14
        '
        'flpEPos
        '
        Me.flpEPos.Controls.Add(Me.LabelApE)
        Me.flpEPos.Controls.Add(Me.LabelApEu)
        Me.flpEPos.Location = New System.Drawing.Point(93, 0)
        Me.flpEPos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpEPos.Name = "flpEPos"
        Me.flpEPos.Size = New System.Drawing.Size(164, 23)
        Me.flpEPos.TabIndex = 7
        '
        'flpEVel
        '
        Me.flpEVel.Controls.Add(Me.LabelVe)
        Me.flpEVel.Controls.Add(Me.LabelVEu)
        Me.flpEVel.Location = New System.Drawing.Point(257, 0)
        Me.flpEVel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpEVel.Name = "flpEVel"
        Me.flpEVel.Size = New System.Drawing.Size(164, 23)
        Me.flpEVel.TabIndex = 8
        '
        'flpEFE
        '
        Me.flpEFE.Controls.Add(Me.LabelFeE)
        Me.flpEFE.Controls.Add(Me.LabelFeEu)
        Me.flpEFE.Location = New System.Drawing.Point(421, 0)
        Me.flpEFE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpEFE.Name = "flpEFE"
        Me.flpEFE.Size = New System.Drawing.Size(164, 23)
        Me.flpEFE.TabIndex = 9
        '
        'flpM11
        '
        Me.flpM11.AutoSize = True
        Me.flpM11.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpM11.Controls.Add(Me.LabelApM11n)
        Me.flpM11.Controls.Add(Me.flpM11Pos)
        Me.flpM11.Controls.Add(Me.flpM11Vel)
        Me.flpM11.Controls.Add(Me.flpM11FE)
        Me.flpM11.Location = New System.Drawing.Point(0, 169)
        Me.flpM11.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM11.Name = "flpM11"
        Me.flpM11.Size = New System.Drawing.Size(585, 23)
        Me.flpM11.TabIndex = 14
        '
        'flpM11Pos
        '
        Me.flpM11Pos.Controls.Add(Me.LabelApM11)
        Me.flpM11Pos.Controls.Add(Me.LabelApM11u)
        Me.flpM11Pos.Location = New System.Drawing.Point(93, 0)
        Me.flpM11Pos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM11Pos.Name = "flpM11Pos"
        Me.flpM11Pos.Size = New System.Drawing.Size(164, 23)
        Me.flpM11Pos.TabIndex = 10
        '
        'flpM11Vel
        '
        Me.flpM11Vel.Controls.Add(Me.LabelVm11)
        Me.flpM11Vel.Controls.Add(Me.LabelVm11u)
        Me.flpM11Vel.Location = New System.Drawing.Point(257, 0)
        Me.flpM11Vel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM11Vel.Name = "flpM11Vel"
        Me.flpM11Vel.Size = New System.Drawing.Size(164, 23)
        Me.flpM11Vel.TabIndex = 11
        '
        'flpM11FE
        '
        Me.flpM11FE.Controls.Add(Me.LabelFeM11)
        Me.flpM11FE.Controls.Add(Me.LabelFeM11u)
        Me.flpM11FE.Location = New System.Drawing.Point(421, 0)
        Me.flpM11FE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM11FE.Name = "flpM11FE"
        Me.flpM11FE.Size = New System.Drawing.Size(164, 23)
        Me.flpM11FE.TabIndex = 12
        '
        'flpM12
        '
        Me.flpM12.AutoSize = True
        Me.flpM12.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpM12.Controls.Add(Me.LabelApM12n)
        Me.flpM12.Controls.Add(Me.flpM12Pos)
        Me.flpM12.Controls.Add(Me.flpM12Vel)
        Me.flpM12.Controls.Add(Me.flpM12FE)
        Me.flpM12.Location = New System.Drawing.Point(0, 192)
        Me.flpM12.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM12.Name = "flpM12"
        Me.flpM12.Size = New System.Drawing.Size(585, 23)
        Me.flpM12.TabIndex = 14
        '
        'flpM12Pos
        '
        Me.flpM12Pos.Controls.Add(Me.LabelApM12)
        Me.flpM12Pos.Controls.Add(Me.LabelApM12u)
        Me.flpM12Pos.Location = New System.Drawing.Point(93, 0)
        Me.flpM12Pos.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM12Pos.Name = "flpM12Pos"
        Me.flpM12Pos.Size = New System.Drawing.Size(164, 23)
        Me.flpM12Pos.TabIndex = 11
        '
        'flpM12Vel
        '
        Me.flpM12Vel.Controls.Add(Me.LabelVm12)
        Me.flpM12Vel.Controls.Add(Me.LabelVm12u)
        Me.flpM12Vel.Location = New System.Drawing.Point(257, 0)
        Me.flpM12Vel.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM12Vel.Name = "flpM12Vel"
        Me.flpM12Vel.Size = New System.Drawing.Size(164, 23)
        Me.flpM12Vel.TabIndex = 12
        '
        'flpM12FE
        '
        Me.flpM12FE.Controls.Add(Me.LabelFeM12)
        Me.flpM12FE.Controls.Add(Me.LabelFeM12u)
        Me.flpM12FE.Location = New System.Drawing.Point(421, 0)
        Me.flpM12FE.Margin = New System.Windows.Forms.Padding(0)
        Me.flpM12FE.Name = "flpM12FE"
        Me.flpM12FE.Size = New System.Drawing.Size(164, 23)
        Me.flpM12FE.TabIndex = 13
        '
        'ToolBoxAxesStatus
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(617, 159)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.tps)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(835, 3)
        Me.Name = "ToolBoxAxesStatus"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "View Axes"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.flpHeader.ResumeLayout(False)
        Me.flpSeparator.ResumeLayout(False)
        Me.flpX.ResumeLayout(False)
        Me.flpXPos.ResumeLayout(False)
        Me.flpXVel.ResumeLayout(False)
        Me.flpXFE.ResumeLayout(False)
        Me.flpY.ResumeLayout(False)
        Me.flpYPos.ResumeLayout(False)
        Me.flpYVel.ResumeLayout(False)
        Me.flpYFE.ResumeLayout(False)
        Me.flpZ.ResumeLayout(False)
        Me.flpZPos.ResumeLayout(False)
        Me.flpZVel.ResumeLayout(False)
        Me.flpZFE.ResumeLayout(False)
        Me.flpXPosUncomp.ResumeLayout(False)
        Me.flpYPosUncomp.ResumeLayout(False)
        Me.flpZPosUncomp.ResumeLayout(False)
        Me.flpR.ResumeLayout(False)
        Me.flpRPos.ResumeLayout(False)
        Me.flpRVel.ResumeLayout(False)
        Me.flpRFE.ResumeLayout(False)
        Me.flpRPosUncomp.ResumeLayout(False)
        Me.flpD.ResumeLayout(False)
        Me.flpDPos.ResumeLayout(False)
        Me.flpDVel.ResumeLayout(False)
        Me.flpDFE.ResumeLayout(False)
        Me.flpE.ResumeLayout(False)
        Me.flpEPos.ResumeLayout(False)
        Me.flpEVel.ResumeLayout(False)
        Me.flpEFE.ResumeLayout(False)
        Me.flpM11.ResumeLayout(False)
        Me.flpM11Pos.ResumeLayout(False)
        Me.flpM11Vel.ResumeLayout(False)
        Me.flpM11FE.ResumeLayout(False)
        Me.flpM12.ResumeLayout(False)
        Me.flpM12Pos.ResumeLayout(False)
        Me.flpM12Vel.ResumeLayout(False)
        Me.flpM12FE.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LabelApXn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelFeX As System.Windows.Forms.Label
    Friend WithEvents LabelFeY As System.Windows.Forms.Label
    Friend WithEvents LabelFeZ As System.Windows.Forms.Label
    Friend WithEvents LabelFeR As System.Windows.Forms.Label
    Friend WithEvents LabelFeD As System.Windows.Forms.Label
    Friend WithEvents LabelFeE As System.Windows.Forms.Label
    Friend WithEvents LabelFeRu As System.Windows.Forms.Label
    Friend WithEvents LabelFeZu As System.Windows.Forms.Label
    Friend WithEvents LabelFeYu As System.Windows.Forms.Label
    Friend WithEvents LabelFeXu As System.Windows.Forms.Label
    Friend WithEvents LabelFeM12u As System.Windows.Forms.Label
    Friend WithEvents LabelFeM12 As System.Windows.Forms.Label
    Friend WithEvents LabelFeM11u As System.Windows.Forms.Label
    Friend WithEvents LabelFeM11 As System.Windows.Forms.Label
    Friend WithEvents LabelFeEu As System.Windows.Forms.Label
    Friend WithEvents LabelFeDu As System.Windows.Forms.Label
    Friend WithEvents LabelApRu As System.Windows.Forms.Label
    Friend WithEvents LabelApZu As System.Windows.Forms.Label
    Friend WithEvents LabelApYu As System.Windows.Forms.Label
    Friend WithEvents LabelApXu As System.Windows.Forms.Label
    Friend WithEvents LabelApX As System.Windows.Forms.Label
    Friend WithEvents LabelApY As System.Windows.Forms.Label
    Friend WithEvents LabelApZ As System.Windows.Forms.Label
    Friend WithEvents LabelApR As System.Windows.Forms.Label
    Friend WithEvents LabelApM12u As System.Windows.Forms.Label
    Friend WithEvents LabelApM12 As System.Windows.Forms.Label
    Friend WithEvents LabelApM11u As System.Windows.Forms.Label
    Friend WithEvents LabelApM11 As System.Windows.Forms.Label
    Friend WithEvents LabelApEu As System.Windows.Forms.Label
    Friend WithEvents LabelApDu As System.Windows.Forms.Label
    Friend WithEvents LabelApE As System.Windows.Forms.Label
    Friend WithEvents LabelApD As System.Windows.Forms.Label
    Friend WithEvents LabelApEn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApDn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApRn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApZn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApYn As System.Windows.Forms.CheckBox
    Friend WithEvents LabelVx As System.Windows.Forms.Label
    Friend WithEvents LabelVy As System.Windows.Forms.Label
    Friend WithEvents LabelVz As System.Windows.Forms.Label
    Friend WithEvents LabelVr As System.Windows.Forms.Label
    Friend WithEvents LabelVRu As System.Windows.Forms.Label
    Friend WithEvents LabelVZu As System.Windows.Forms.Label
    Friend WithEvents LabelVYu As System.Windows.Forms.Label
    Friend WithEvents LabelVXu As System.Windows.Forms.Label
    Friend WithEvents LabelVm12 As System.Windows.Forms.Label
    Friend WithEvents LabelVm12u As System.Windows.Forms.Label
    Friend WithEvents LabelVm11 As System.Windows.Forms.Label
    Friend WithEvents LabelVm11u As System.Windows.Forms.Label
    Friend WithEvents LabelVe As System.Windows.Forms.Label
    Friend WithEvents LabelVd As System.Windows.Forms.Label
    Friend WithEvents LabelVEu As System.Windows.Forms.Label
    Friend WithEvents LabelVDu As System.Windows.Forms.Label
    Friend WithEvents tps As Plot.ToolBoxPlotStatus
    Friend WithEvents LabelApM12n As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApM11n As System.Windows.Forms.CheckBox
    Friend WithEvents LabelApRu2 As System.Windows.Forms.Label
    Friend WithEvents LabelApZu2 As System.Windows.Forms.Label
    Friend WithEvents LabelApYu2 As System.Windows.Forms.Label
    Friend WithEvents LabelApXu2 As System.Windows.Forms.Label
    Friend WithEvents LabelApXuncomp As System.Windows.Forms.Label
    Friend WithEvents LabelApYuncomp As System.Windows.Forms.Label
    Friend WithEvents LabelApZuncomp As System.Windows.Forms.Label
    Friend WithEvents LabelApRuncomp As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents flpHeader As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LabelAxis As System.Windows.Forms.Label
    Friend WithEvents LabelPosition As Label
    Friend WithEvents LabelVelocity As Label
    Friend WithEvents LabelFE As Label
    Friend WithEvents flpSeparator As FlowLayoutPanel
    Friend WithEvents LabelSeparatorAxis As Label
    Friend WithEvents LabelSeparatorPosition As Label
    Friend WithEvents LabelSeparatorVelocity As Label
    Friend WithEvents LabelSeparatorFELabelSeparatorFE As Label
    Friend WithEvents flpX As FlowLayoutPanel
    Friend WithEvents flpXPos As FlowLayoutPanel
    Friend WithEvents flpXVel As FlowLayoutPanel
    Friend WithEvents flpXFE As FlowLayoutPanel
    Friend WithEvents flpY As FlowLayoutPanel
    Friend WithEvents flpYPos As FlowLayoutPanel
    Friend WithEvents flpYVel As FlowLayoutPanel
    Friend WithEvents flpYFE As FlowLayoutPanel
    Friend WithEvents flpZ As FlowLayoutPanel
    Friend WithEvents flpZPos As FlowLayoutPanel
    Friend WithEvents flpZVel As FlowLayoutPanel
    Friend WithEvents flpZFE As FlowLayoutPanel
    Friend WithEvents LabelPositionUncomp As Label
    Friend WithEvents LabelSeparatorPositionUncomp As Label
    Friend WithEvents flpXPosUncomp As FlowLayoutPanel
    Friend WithEvents flpYPosUncomp As FlowLayoutPanel
    Friend WithEvents flpZPosUncomp As FlowLayoutPanel
    Friend WithEvents flpR As FlowLayoutPanel
    Friend WithEvents flpRPos As FlowLayoutPanel
    Friend WithEvents flpRVel As FlowLayoutPanel
    Friend WithEvents flpRFE As FlowLayoutPanel
    Friend WithEvents flpRPosUncomp As FlowLayoutPanel
    Friend WithEvents flpD As FlowLayoutPanel
    Friend WithEvents flpDPos As FlowLayoutPanel
    Friend WithEvents flpDVel As FlowLayoutPanel
    Friend WithEvents flpDFE As FlowLayoutPanel
    Friend WithEvents flpE As FlowLayoutPanel
    Friend WithEvents flpEPos As FlowLayoutPanel
    Friend WithEvents flpEVel As FlowLayoutPanel
    Friend WithEvents flpEFE As FlowLayoutPanel
    Friend WithEvents flpM11 As FlowLayoutPanel
    Friend WithEvents flpM11Pos As FlowLayoutPanel
    Friend WithEvents flpM11Vel As FlowLayoutPanel
    Friend WithEvents flpM11FE As FlowLayoutPanel
    Friend WithEvents flpM12 As FlowLayoutPanel
    Friend WithEvents flpM12Pos As FlowLayoutPanel
    Friend WithEvents flpM12Vel As FlowLayoutPanel
    Friend WithEvents flpM12FE As FlowLayoutPanel
End Class
