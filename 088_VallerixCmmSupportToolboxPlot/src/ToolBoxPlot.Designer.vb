<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolBoxPlot
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.bCreate = New System.Windows.Forms.Button()
        Me.lbPlotItems = New Vallerix.Cmm.Support.Forms.ListBox()
        Me.tbTime = New System.Windows.Forms.TextBox()
        Me.tbSampleRate = New System.Windows.Forms.TextBox()
        Me.tbSamples = New System.Windows.Forms.TextBox()
        Me.lTime = New System.Windows.Forms.Label()
        Me.lSamples = New System.Windows.Forms.Label()
        Me.lSampleRate = New System.Windows.Forms.Label()
        Me.bDelete = New System.Windows.Forms.Button()
        Me.lbSources = New Vallerix.Cmm.Support.Forms.ListBox()
        Me.SplitVertical = New System.Windows.Forms.SplitContainer()
        Me.SplitHorizontalPlot = New System.Windows.Forms.SplitContainer()
        Me.gbPlotSources = New System.Windows.Forms.GroupBox()
        Me.tbStopCondition = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbStartCondition = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bDataItemSetDelete = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbDataItemSets = New System.Windows.Forms.ComboBox()
        Me.cbPlotType = New System.Windows.Forms.ComboBox()
        Me.bRemove = New System.Windows.Forms.Button()
        Me.tps = New Vallerix.Cmm.Support.Toolbox.Plot.ToolBoxPlotStatus()
        Me.SplitHorizontalSources = New System.Windows.Forms.SplitContainer()
        Me.gbSources = New System.Windows.Forms.GroupBox()
        Me.bAdd = New System.Windows.Forms.Button()
        Me.gbSourceEdition = New System.Windows.Forms.GroupBox()
        Me.lblYAxis = New System.Windows.Forms.Label()
        Me.lblXAxis = New System.Windows.Forms.Label()
        Me.tbXUnits = New System.Windows.Forms.TextBox()
        Me.nudFactor = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudCountBits = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudStartBit = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAddress = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.tbYUnits = New System.Windows.Forms.TextBox()
        Me.cbF2 = New System.Windows.Forms.ComboBox()
        Me.cbF1 = New System.Windows.Forms.ComboBox()
        Me.cbOperation = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbSigned = New System.Windows.Forms.CheckBox()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbAddressType = New System.Windows.Forms.ComboBox()
        Me.gbReadDef = New System.Windows.Forms.GroupBox()
        Me.bReadDef = New System.Windows.Forms.Button()
        Me.tbOnlineDef = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SplitVertical.Panel1.SuspendLayout()
        Me.SplitVertical.Panel2.SuspendLayout()
        Me.SplitVertical.SuspendLayout()
        Me.SplitHorizontalPlot.Panel1.SuspendLayout()
        Me.SplitHorizontalPlot.Panel2.SuspendLayout()
        Me.SplitHorizontalPlot.SuspendLayout()
        Me.gbPlotSources.SuspendLayout()
        Me.SplitHorizontalSources.Panel1.SuspendLayout()
        Me.SplitHorizontalSources.Panel2.SuspendLayout()
        Me.SplitHorizontalSources.SuspendLayout()
        Me.gbSources.SuspendLayout()
        Me.gbSourceEdition.SuspendLayout()
        CType(Me.nudFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCountBits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStartBit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbReadDef.SuspendLayout()
        Me.SuspendLayout()
        '
        'bCreate
        '
        Me.bCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCreate.Location = New System.Drawing.Point(307, 241)
        Me.bCreate.Name = "bCreate"
        Me.bCreate.Size = New System.Drawing.Size(75, 23)
        Me.bCreate.TabIndex = 22
        Me.bCreate.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.bCreate, "apply creation or modification of source")
        Me.bCreate.UseVisualStyleBackColor = True
        '
        'lbPlotItems
        '
        Me.lbPlotItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbPlotItems.BackColor = System.Drawing.Color.White
        Me.lbPlotItems.BottomIndex = 0
        Me.lbPlotItems.Location = New System.Drawing.Point(6, 45)
        Me.lbPlotItems.Name = "lbPlotItems"
        Me.lbPlotItems.SelectedIndex = -1
        Me.lbPlotItems.SelectedIndex2 = -1
        Me.lbPlotItems.SelectedIndex2Visible = True
        Me.lbPlotItems.SelectedIndexVisible = True
        Me.lbPlotItems.Size = New System.Drawing.Size(329, 119)
        Me.lbPlotItems.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.lbPlotItems, "plot source items list")
        Me.lbPlotItems.TopIndex = 0
        '
        'tbTime
        '
        Me.tbTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTime.Location = New System.Drawing.Point(133, 197)
        Me.tbTime.Name = "tbTime"
        Me.tbTime.Size = New System.Drawing.Size(202, 20)
        Me.tbTime.TabIndex = 23
        Me.tbTime.Text = "0"
        Me.ToolTip1.SetToolTip(Me.tbTime, "time for plot in milliseconds (duration)")
        '
        'tbSampleRate
        '
        Me.tbSampleRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSampleRate.Location = New System.Drawing.Point(133, 249)
        Me.tbSampleRate.Name = "tbSampleRate"
        Me.tbSampleRate.Size = New System.Drawing.Size(202, 20)
        Me.tbSampleRate.TabIndex = 25
        Me.tbSampleRate.TabStop = False
        Me.tbSampleRate.Text = "0"
        Me.ToolTip1.SetToolTip(Me.tbSampleRate, "plot sample rate in milliseconds")
        '
        'tbSamples
        '
        Me.tbSamples.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSamples.Location = New System.Drawing.Point(133, 223)
        Me.tbSamples.Name = "tbSamples"
        Me.tbSamples.Size = New System.Drawing.Size(202, 20)
        Me.tbSamples.TabIndex = 24
        Me.tbSamples.Text = "0"
        Me.ToolTip1.SetToolTip(Me.tbSamples, "number of samples per source")
        '
        'lTime
        '
        Me.lTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lTime.AutoSize = True
        Me.lTime.Location = New System.Drawing.Point(12, 200)
        Me.lTime.Name = "lTime"
        Me.lTime.Size = New System.Drawing.Size(73, 13)
        Me.lTime.TabIndex = 11
        Me.lTime.Text = "Plot Time [ms]"
        '
        'lSamples
        '
        Me.lSamples.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lSamples.AutoSize = True
        Me.lSamples.Location = New System.Drawing.Point(12, 226)
        Me.lSamples.Name = "lSamples"
        Me.lSamples.Size = New System.Drawing.Size(47, 13)
        Me.lSamples.TabIndex = 12
        Me.lSamples.Text = "Samples"
        '
        'lSampleRate
        '
        Me.lSampleRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lSampleRate.AutoSize = True
        Me.lSampleRate.Location = New System.Drawing.Point(12, 252)
        Me.lSampleRate.Name = "lSampleRate"
        Me.lSampleRate.Size = New System.Drawing.Size(85, 13)
        Me.lSampleRate.TabIndex = 13
        Me.lSampleRate.Text = "Sample rate [ms]"
        '
        'bDelete
        '
        Me.bDelete.Location = New System.Drawing.Point(6, 16)
        Me.bDelete.Name = "bDelete"
        Me.bDelete.Size = New System.Drawing.Size(30, 23)
        Me.bDelete.TabIndex = 5
        Me.bDelete.Text = " X "
        Me.ToolTip1.SetToolTip(Me.bDelete, "delete source from list")
        Me.bDelete.UseVisualStyleBackColor = True
        '
        'lbSources
        '
        Me.lbSources.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbSources.BackColor = System.Drawing.Color.White
        Me.lbSources.BottomIndex = 0
        Me.lbSources.Location = New System.Drawing.Point(41, 18)
        Me.lbSources.Name = "lbSources"
        Me.lbSources.SelectedIndex = -1
        Me.lbSources.SelectedIndex2 = -1
        Me.lbSources.SelectedIndex2Visible = True
        Me.lbSources.SelectedIndexVisible = True
        Me.lbSources.Size = New System.Drawing.Size(347, 137)
        Me.lbSources.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.lbSources, "list of defined sources that can be added to plot items list")
        Me.lbSources.TopIndex = 0
        '
        'SplitVertical
        '
        Me.SplitVertical.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitVertical.Location = New System.Drawing.Point(0, 0)
        Me.SplitVertical.Name = "SplitVertical"
        '
        'SplitVertical.Panel1
        '
        Me.SplitVertical.Panel1.Controls.Add(Me.SplitHorizontalPlot)
        '
        'SplitVertical.Panel2
        '
        Me.SplitVertical.Panel2.Controls.Add(Me.SplitHorizontalSources)
        Me.SplitVertical.Size = New System.Drawing.Size(774, 441)
        Me.SplitVertical.SplitterDistance = 376
        Me.SplitVertical.TabIndex = 16
        Me.SplitVertical.TabStop = False
        '
        'SplitHorizontalPlot
        '
        Me.SplitHorizontalPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitHorizontalPlot.Location = New System.Drawing.Point(0, 0)
        Me.SplitHorizontalPlot.Name = "SplitHorizontalPlot"
        Me.SplitHorizontalPlot.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitHorizontalPlot.Panel1
        '
        Me.SplitHorizontalPlot.Panel1.Controls.Add(Me.gbPlotSources)
        '
        'SplitHorizontalPlot.Panel2
        '
        Me.SplitHorizontalPlot.Panel2.Controls.Add(Me.tps)
        Me.SplitHorizontalPlot.Size = New System.Drawing.Size(376, 441)
        Me.SplitHorizontalPlot.SplitterDistance = 345
        Me.SplitHorizontalPlot.TabIndex = 20
        Me.SplitHorizontalPlot.TabStop = False
        '
        'gbPlotSources
        '
        Me.gbPlotSources.Controls.Add(Me.tbStopCondition)
        Me.gbPlotSources.Controls.Add(Me.Label2)
        Me.gbPlotSources.Controls.Add(Me.tbStartCondition)
        Me.gbPlotSources.Controls.Add(Me.Label1)
        Me.gbPlotSources.Controls.Add(Me.bDataItemSetDelete)
        Me.gbPlotSources.Controls.Add(Me.Label4)
        Me.gbPlotSources.Controls.Add(Me.cbDataItemSets)
        Me.gbPlotSources.Controls.Add(Me.cbPlotType)
        Me.gbPlotSources.Controls.Add(Me.lbPlotItems)
        Me.gbPlotSources.Controls.Add(Me.tbSamples)
        Me.gbPlotSources.Controls.Add(Me.bRemove)
        Me.gbPlotSources.Controls.Add(Me.lSampleRate)
        Me.gbPlotSources.Controls.Add(Me.tbTime)
        Me.gbPlotSources.Controls.Add(Me.tbSampleRate)
        Me.gbPlotSources.Controls.Add(Me.lSamples)
        Me.gbPlotSources.Controls.Add(Me.lTime)
        Me.gbPlotSources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbPlotSources.Location = New System.Drawing.Point(0, 0)
        Me.gbPlotSources.Name = "gbPlotSources"
        Me.gbPlotSources.Size = New System.Drawing.Size(376, 345)
        Me.gbPlotSources.TabIndex = 18
        Me.gbPlotSources.TabStop = False
        Me.gbPlotSources.Text = "Plot items"
        '
        'tbStopCondition
        '
        Me.tbStopCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbStopCondition.Location = New System.Drawing.Point(133, 301)
        Me.tbStopCondition.Name = "tbStopCondition"
        Me.tbStopCondition.Size = New System.Drawing.Size(202, 20)
        Me.tbStopCondition.TabIndex = 68
        Me.ToolTip1.SetToolTip(Me.tbStopCondition, "number of samples per source")
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 304)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 67
        Me.Label2.Text = "Stop condition"
        '
        'tbStartCondition
        '
        Me.tbStartCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbStartCondition.Location = New System.Drawing.Point(133, 275)
        Me.tbStartCondition.Name = "tbStartCondition"
        Me.tbStartCondition.Size = New System.Drawing.Size(202, 20)
        Me.tbStartCondition.TabIndex = 66
        Me.ToolTip1.SetToolTip(Me.tbStartCondition, "number of samples per source")
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 278)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 65
        Me.Label1.Text = "Start condition"
        '
        'bDataItemSetDelete
        '
        Me.bDataItemSetDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bDataItemSetDelete.Location = New System.Drawing.Point(339, 16)
        Me.bDataItemSetDelete.Name = "bDataItemSetDelete"
        Me.bDataItemSetDelete.Size = New System.Drawing.Size(30, 23)
        Me.bDataItemSetDelete.TabIndex = 1
        Me.bDataItemSetDelete.Text = " X "
        Me.ToolTip1.SetToolTip(Me.bDataItemSetDelete, "remove source items from list")
        Me.bDataItemSetDelete.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 173)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 64
        Me.Label4.Text = "Plot Type"
        '
        'cbDataItemSets
        '
        Me.cbDataItemSets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDataItemSets.DisplayMember = "Name"
        Me.cbDataItemSets.FormattingEnabled = True
        Me.cbDataItemSets.Location = New System.Drawing.Point(6, 18)
        Me.cbDataItemSets.Name = "cbDataItemSets"
        Me.cbDataItemSets.Size = New System.Drawing.Size(329, 21)
        Me.cbDataItemSets.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.cbDataItemSets, "Plot Items Set")
        '
        'cbPlotType
        '
        Me.cbPlotType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbPlotType.FormattingEnabled = True
        Me.cbPlotType.Items.AddRange(New Object() {"Fixed time plot", "Fixed sample rate", "Continuos mode", "Software Trigger"})
        Me.cbPlotType.Location = New System.Drawing.Point(133, 170)
        Me.cbPlotType.Name = "cbPlotType"
        Me.cbPlotType.Size = New System.Drawing.Size(202, 21)
        Me.cbPlotType.TabIndex = 63
        Me.ToolTip1.SetToolTip(Me.cbPlotType, "Choose what kind of plot you want...")
        '
        'bRemove
        '
        Me.bRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bRemove.Location = New System.Drawing.Point(341, 45)
        Me.bRemove.Name = "bRemove"
        Me.bRemove.Size = New System.Drawing.Size(30, 23)
        Me.bRemove.TabIndex = 3
        Me.bRemove.Text = ">>"
        Me.ToolTip1.SetToolTip(Me.bRemove, "remove source items from list")
        Me.bRemove.UseVisualStyleBackColor = True
        '
        'tps
        '
        Me.tps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tps.Location = New System.Drawing.Point(0, 0)
        Me.tps.Name = "tps"
        Me.tps.Size = New System.Drawing.Size(376, 92)
        Me.tps.TabIndex = 65
        '
        'SplitHorizontalSources
        '
        Me.SplitHorizontalSources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitHorizontalSources.Location = New System.Drawing.Point(0, 0)
        Me.SplitHorizontalSources.Name = "SplitHorizontalSources"
        Me.SplitHorizontalSources.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitHorizontalSources.Panel1
        '
        Me.SplitHorizontalSources.Panel1.Controls.Add(Me.gbSources)
        '
        'SplitHorizontalSources.Panel2
        '
        Me.SplitHorizontalSources.Panel2.Controls.Add(Me.gbSourceEdition)
        Me.SplitHorizontalSources.Size = New System.Drawing.Size(394, 441)
        Me.SplitHorizontalSources.SplitterDistance = 161
        Me.SplitHorizontalSources.TabIndex = 0
        Me.SplitHorizontalSources.TabStop = False
        '
        'gbSources
        '
        Me.gbSources.Controls.Add(Me.bAdd)
        Me.gbSources.Controls.Add(Me.lbSources)
        Me.gbSources.Controls.Add(Me.bDelete)
        Me.gbSources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbSources.Location = New System.Drawing.Point(0, 0)
        Me.gbSources.Name = "gbSources"
        Me.gbSources.Size = New System.Drawing.Size(394, 161)
        Me.gbSources.TabIndex = 16
        Me.gbSources.TabStop = False
        Me.gbSources.Text = "Pre-defined sources"
        '
        'bAdd
        '
        Me.bAdd.Location = New System.Drawing.Point(6, 45)
        Me.bAdd.Name = "bAdd"
        Me.bAdd.Size = New System.Drawing.Size(30, 23)
        Me.bAdd.TabIndex = 6
        Me.bAdd.Text = "<<"
        Me.ToolTip1.SetToolTip(Me.bAdd, "add source items to list")
        Me.bAdd.UseVisualStyleBackColor = True
        '
        'gbSourceEdition
        '
        Me.gbSourceEdition.Controls.Add(Me.lblYAxis)
        Me.gbSourceEdition.Controls.Add(Me.lblXAxis)
        Me.gbSourceEdition.Controls.Add(Me.tbXUnits)
        Me.gbSourceEdition.Controls.Add(Me.nudFactor)
        Me.gbSourceEdition.Controls.Add(Me.nudCountBits)
        Me.gbSourceEdition.Controls.Add(Me.nudStartBit)
        Me.gbSourceEdition.Controls.Add(Me.nudAddress)
        Me.gbSourceEdition.Controls.Add(Me.tbYUnits)
        Me.gbSourceEdition.Controls.Add(Me.cbF2)
        Me.gbSourceEdition.Controls.Add(Me.cbF1)
        Me.gbSourceEdition.Controls.Add(Me.cbOperation)
        Me.gbSourceEdition.Controls.Add(Me.Label10)
        Me.gbSourceEdition.Controls.Add(Me.Label9)
        Me.gbSourceEdition.Controls.Add(Me.cbSigned)
        Me.gbSourceEdition.Controls.Add(Me.tbName)
        Me.gbSourceEdition.Controls.Add(Me.Label8)
        Me.gbSourceEdition.Controls.Add(Me.Label5)
        Me.gbSourceEdition.Controls.Add(Me.cbAddressType)
        Me.gbSourceEdition.Controls.Add(Me.gbReadDef)
        Me.gbSourceEdition.Controls.Add(Me.bCreate)
        Me.gbSourceEdition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbSourceEdition.Location = New System.Drawing.Point(0, 0)
        Me.gbSourceEdition.Name = "gbSourceEdition"
        Me.gbSourceEdition.Size = New System.Drawing.Size(394, 276)
        Me.gbSourceEdition.TabIndex = 17
        Me.gbSourceEdition.TabStop = False
        Me.gbSourceEdition.Text = "Create/Edit source"
        '
        'lblYAxis
        '
        Me.lblYAxis.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblYAxis.AutoSize = True
        Me.lblYAxis.Location = New System.Drawing.Point(179, 136)
        Me.lblYAxis.Name = "lblYAxis"
        Me.lblYAxis.Size = New System.Drawing.Size(60, 13)
        Me.lblYAxis.TabIndex = 25
        Me.lblYAxis.Text = "Y axis label"
        '
        'lblXAxis
        '
        Me.lblXAxis.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblXAxis.AutoSize = True
        Me.lblXAxis.Location = New System.Drawing.Point(179, 157)
        Me.lblXAxis.Name = "lblXAxis"
        Me.lblXAxis.Size = New System.Drawing.Size(60, 13)
        Me.lblXAxis.TabIndex = 24
        Me.lblXAxis.Text = "X axis label"
        '
        'tbXUnits
        '
        Me.tbXUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbXUnits.Location = New System.Drawing.Point(243, 154)
        Me.tbXUnits.Name = "tbXUnits"
        Me.tbXUnits.Size = New System.Drawing.Size(139, 20)
        Me.tbXUnits.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.tbXUnits, "Label for X axis (for example ""Time [ms]"")")
        '
        'nudFactor
        '
        Me.nudFactor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudFactor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudFactor.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudFactor.Location = New System.Drawing.Point(65, 134)
        Me.nudFactor.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudFactor.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudFactor.Name = "nudFactor"
        Me.nudFactor.Size = New System.Drawing.Size(102, 20)
        Me.nudFactor.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.nudFactor, "conversion factor (this value will be multiplied with gathered value)")
        Me.nudFactor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nudCountBits
        '
        Me.nudCountBits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudCountBits.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudCountBits.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCountBits.Location = New System.Drawing.Point(284, 108)
        Me.nudCountBits.Maximum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.nudCountBits.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCountBits.Name = "nudCountBits"
        Me.nudCountBits.Size = New System.Drawing.Size(35, 20)
        Me.nudCountBits.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.nudCountBits, "bits count (length: 1 to 24)")
        Me.nudCountBits.Value = New Decimal(New Integer() {24, 0, 0, 0})
        '
        'nudStartBit
        '
        Me.nudStartBit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudStartBit.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStartBit.Location = New System.Drawing.Point(243, 108)
        Me.nudStartBit.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.nudStartBit.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStartBit.Name = "nudStartBit"
        Me.nudStartBit.Size = New System.Drawing.Size(35, 20)
        Me.nudStartBit.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.nudStartBit, "start bit (LSB: 0 to MSB: 23)")
        Me.nudStartBit.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudAddress
        '
        Me.nudAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudAddress.Hexadecimal = True
        Me.nudAddress.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAddress.Location = New System.Drawing.Point(173, 108)
        Me.nudAddress.Maximum = New Decimal(New Integer() {13107199, 0, 0, 0})
        Me.nudAddress.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudAddress.Name = "nudAddress"
        Me.nudAddress.Size = New System.Drawing.Size(64, 20)
        Me.nudAddress.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.nudAddress, "address in hexadecimal")
        Me.nudAddress.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'tbYUnits
        '
        Me.tbYUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbYUnits.Location = New System.Drawing.Point(243, 132)
        Me.tbYUnits.Name = "tbYUnits"
        Me.tbYUnits.Size = New System.Drawing.Size(139, 20)
        Me.tbYUnits.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.tbYUnits, "Label for Y axis (for example ""position [mm]"")")
        '
        'cbF2
        '
        Me.cbF2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbF2.FormattingEnabled = True
        Me.cbF2.Location = New System.Drawing.Point(173, 207)
        Me.cbF2.Name = "cbF2"
        Me.cbF2.Size = New System.Drawing.Size(209, 21)
        Me.cbF2.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.cbF2, "2 source")
        '
        'cbF1
        '
        Me.cbF1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbF1.FormattingEnabled = True
        Me.cbF1.Location = New System.Drawing.Point(173, 180)
        Me.cbF1.Name = "cbF1"
        Me.cbF1.Size = New System.Drawing.Size(209, 21)
        Me.cbF1.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.cbF1, "1 source")
        '
        'cbOperation
        '
        Me.cbOperation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbOperation.FormattingEnabled = True
        Me.cbOperation.Location = New System.Drawing.Point(65, 180)
        Me.cbOperation.Name = "cbOperation"
        Me.cbOperation.Size = New System.Drawing.Size(102, 21)
        Me.cbOperation.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.cbOperation, "math operation type selection")
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(15, 183)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(31, 13)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "Math"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(15, 137)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(37, 13)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Factor"
        '
        'cbSigned
        '
        Me.cbSigned.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSigned.AutoSize = True
        Me.cbSigned.Location = New System.Drawing.Point(325, 109)
        Me.cbSigned.Name = "cbSigned"
        Me.cbSigned.Size = New System.Drawing.Size(57, 17)
        Me.cbSigned.TabIndex = 15
        Me.cbSigned.Text = "signed"
        Me.ToolTip1.SetToolTip(Me.cbSigned, "should be interpreted as signed or unsigned")
        Me.cbSigned.UseVisualStyleBackColor = True
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.Location = New System.Drawing.Point(65, 81)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(317, 20)
        Me.tbName.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.tbName, "source name (must be unique in the list)")
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 84)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Name"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Address"
        '
        'cbAddressType
        '
        Me.cbAddressType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbAddressType.FormattingEnabled = True
        Me.cbAddressType.Location = New System.Drawing.Point(65, 107)
        Me.cbAddressType.Name = "cbAddressType"
        Me.cbAddressType.Size = New System.Drawing.Size(102, 21)
        Me.cbAddressType.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.cbAddressType, "address type")
        '
        'gbReadDef
        '
        Me.gbReadDef.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbReadDef.Controls.Add(Me.bReadDef)
        Me.gbReadDef.Controls.Add(Me.tbOnlineDef)
        Me.gbReadDef.Location = New System.Drawing.Point(6, 19)
        Me.gbReadDef.Name = "gbReadDef"
        Me.gbReadDef.Size = New System.Drawing.Size(382, 55)
        Me.gbReadDef.TabIndex = 6
        Me.gbReadDef.TabStop = False
        Me.gbReadDef.Text = "Read online definition"
        '
        'bReadDef
        '
        Me.bReadDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bReadDef.Location = New System.Drawing.Point(301, 17)
        Me.bReadDef.Name = "bReadDef"
        Me.bReadDef.Size = New System.Drawing.Size(75, 23)
        Me.bReadDef.TabIndex = 8
        Me.bReadDef.Text = "Read"
        Me.ToolTip1.SetToolTip(Me.bReadDef, "read definition")
        Me.bReadDef.UseVisualStyleBackColor = True
        '
        'tbOnlineDef
        '
        Me.tbOnlineDef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbOnlineDef.Location = New System.Drawing.Point(6, 19)
        Me.tbOnlineDef.Name = "tbOnlineDef"
        Me.tbOnlineDef.Size = New System.Drawing.Size(289, 20)
        Me.tbOnlineDef.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.tbOnlineDef, "type a variable to read definition from controller" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(macros available from Macro Definitions)")
        '
        'ToolBoxPlot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(774, 441)
        Me.Controls.Add(Me.SplitVertical)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(790, 475)
        Me.Name = "ToolBoxPlot"
        Me.Text = "ToolBoxPlot"
        Me.SplitVertical.Panel1.ResumeLayout(False)
        Me.SplitVertical.Panel2.ResumeLayout(False)
        Me.SplitVertical.ResumeLayout(False)
        Me.SplitHorizontalPlot.Panel1.ResumeLayout(False)
        Me.SplitHorizontalPlot.Panel2.ResumeLayout(False)
        Me.SplitHorizontalPlot.ResumeLayout(False)
        Me.gbPlotSources.ResumeLayout(False)
        Me.gbPlotSources.PerformLayout()
        Me.SplitHorizontalSources.Panel1.ResumeLayout(False)
        Me.SplitHorizontalSources.Panel2.ResumeLayout(False)
        Me.SplitHorizontalSources.ResumeLayout(False)
        Me.gbSources.ResumeLayout(False)
        Me.gbSourceEdition.ResumeLayout(False)
        Me.gbSourceEdition.PerformLayout()
        CType(Me.nudFactor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCountBits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStartBit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbReadDef.ResumeLayout(False)
        Me.gbReadDef.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bCreate As System.Windows.Forms.Button
    Friend WithEvents lbPlotItems As Vallerix.Cmm.Support.Forms.ListBox
    Friend WithEvents tbTime As System.Windows.Forms.TextBox
    Friend WithEvents tbSampleRate As System.Windows.Forms.TextBox
    Friend WithEvents tbSamples As System.Windows.Forms.TextBox
    Friend WithEvents lTime As System.Windows.Forms.Label
    Friend WithEvents lSamples As System.Windows.Forms.Label
    Friend WithEvents lSampleRate As System.Windows.Forms.Label
    Friend WithEvents bDelete As System.Windows.Forms.Button
    Friend WithEvents lbSources As Vallerix.Cmm.Support.Forms.ListBox
    Friend WithEvents SplitVertical As System.Windows.Forms.SplitContainer
    Friend WithEvents gbSources As System.Windows.Forms.GroupBox
    Friend WithEvents gbPlotSources As System.Windows.Forms.GroupBox
    Friend WithEvents bRemove As System.Windows.Forms.Button
    Friend WithEvents bAdd As System.Windows.Forms.Button
    Friend WithEvents gbSourceEdition As System.Windows.Forms.GroupBox
    Friend WithEvents SplitHorizontalPlot As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitHorizontalSources As System.Windows.Forms.SplitContainer
    Friend WithEvents gbReadDef As System.Windows.Forms.GroupBox
    Friend WithEvents bReadDef As System.Windows.Forms.Button
    Friend WithEvents tbOnlineDef As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbAddressType As System.Windows.Forms.ComboBox
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbSigned As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbF2 As System.Windows.Forms.ComboBox
    Friend WithEvents cbF1 As System.Windows.Forms.ComboBox
    Friend WithEvents cbOperation As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbYUnits As System.Windows.Forms.TextBox
    Friend WithEvents nudAddress As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudCountBits As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudStartBit As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudFactor As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents cbDataItemSets As System.Windows.Forms.ComboBox
    Friend WithEvents bDataItemSetDelete As System.Windows.Forms.Button
    Friend WithEvents tbXUnits As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbPlotType As System.Windows.Forms.ComboBox
    Friend WithEvents tps As ToolBoxPlotStatus
    Friend WithEvents tbStopCondition As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbStartCondition As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblYAxis As System.Windows.Forms.Label
    Friend WithEvents lblXAxis As System.Windows.Forms.Label
End Class
