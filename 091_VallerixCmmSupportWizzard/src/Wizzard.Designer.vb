<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wizzard
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            If Not (wContents Is Nothing) Then
                For Each content As Vallerix.Cmm.Support.Services.IWizzardContent In wContents.Values
                    If TypeOf content Is IDisposable Then
                        CType(content, IDisposable).Dispose()
                    End If
                Next
                wContents.Clear()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub 'Dispose

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Wizzard))
        Me.wNavigationBar = New Vallerix.Cmm.Support.Wizzard.WizzNavigationBar
        Me.wTree = New Vallerix.Cmm.Support.Wizzard.WizzTree
        Me.wAxisSelection = New Vallerix.Cmm.Support.Wizzard.WizzMotorSelection
        Me.wPanelContent = New System.Windows.Forms.Panel
        Me.btnHelp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'wNavigationBar
        '
        Me.wNavigationBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.wNavigationBar.Location = New System.Drawing.Point(0, 556)
        Me.wNavigationBar.Name = "wNavigationBar"
        Me.wNavigationBar.Size = New System.Drawing.Size(700, 50)
        Me.wNavigationBar.TabIndex = 1
        '
        'wTree
        '
        Me.wTree.BackColor = System.Drawing.Color.White
        Me.wTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.wTree.Location = New System.Drawing.Point(0, 0)
        Me.wTree.Name = "wTree"
        Me.wTree.Size = New System.Drawing.Size(150, 556)
        Me.wTree.TabIndex = 2
        '
        'wAxisSelection
        '
        Me.wAxisSelection.Dock = System.Windows.Forms.DockStyle.Top
        Me.wAxisSelection.Location = New System.Drawing.Point(150, 0)
        Me.wAxisSelection.Name = "wAxisSelection"
        Me.wAxisSelection.SelectedAxis = CType(0, Vallerix.Cmm.Driver.Devices.CmcMotors)
        Me.wAxisSelection.Size = New System.Drawing.Size(550, 50)
        Me.wAxisSelection.TabIndex = 3
        Me.wAxisSelection.VisibleAxisTypes = CType(0, Vallerix.Cmm.Driver.Devices.CmcAxisType)
        '
        'wPanelContent
        '
        Me.wPanelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wPanelContent.Location = New System.Drawing.Point(150, 50)
        Me.wPanelContent.Name = "wPanelContent"
        Me.wPanelContent.Size = New System.Drawing.Size(550, 506)
        Me.wPanelContent.TabIndex = 4
        '
        'btnHelp
        '
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(156, 6)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(24, 24)
        Me.btnHelp.TabIndex = 6
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'Wizzard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(700, 606)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.wPanelContent)
        Me.Controls.Add(Me.wAxisSelection)
        Me.Controls.Add(Me.wTree)
        Me.Controls.Add(Me.wNavigationBar)
        Me.Name = "Wizzard"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "CMM"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wNavigationBar As WizzNavigationBar
    Friend WithEvents wTree As WizzTree
    Friend WithEvents wAxisSelection As WizzMotorSelection
    Friend WithEvents wPanelContent As System.Windows.Forms.Panel
    Friend WithEvents btnHelp As System.Windows.Forms.Button
End Class
