<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Report
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.wNavigationBar = New Vallerix.Cmm.Support.Wizzard.WizzNavigationBar()
        Me.wTree = New Vallerix.Cmm.Support.Wizzard.WizzTree()
        Me.wAxisSelection = New Vallerix.Cmm.Support.Wizzard.WizzMotorSelection()
        Me.wPanelContent = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'wNavigationBar
        '
        Me.wNavigationBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.wNavigationBar.Location = New System.Drawing.Point(0, 500)
        Me.wNavigationBar.Name = "wNavigationBar"
        Me.wNavigationBar.TabIndex = 1
        '
        'wTree
        '
        Me.wTree.BackColor = System.Drawing.Color.White
        Me.wTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.wTree.Location = New System.Drawing.Point(0, 0)
        Me.wTree.Name = "wTree"
        Me.wTree.TabIndex = 2
        '
        'wAxisSelection
        '
        Me.wAxisSelection.Dock = System.Windows.Forms.DockStyle.Top
        Me.wAxisSelection.Location = New System.Drawing.Point(150, 0)
        Me.wAxisSelection.Name = "wAxisSelection"
        Me.wAxisSelection.TabIndex = 3
        '
        'wPanelContent
        '
        Me.wPanelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wPanelContent.Location = New System.Drawing.Point(150, 50)
        Me.wPanelContent.Name = "wPanelContent"
        Me.wPanelContent.Size = New System.Drawing.Size(550, 450)
        Me.wPanelContent.TabIndex = 4
        '
        'Report
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(700, 550)
        Me.Controls.Add(Me.wPanelContent)
        Me.Controls.Add(Me.wAxisSelection)
        Me.Controls.Add(Me.wTree)
        Me.Controls.Add(Me.wNavigationBar)
        Me.Name = "Wizard"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "CMM"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wNavigationBar As Vallerix.Cmm.Support.Wizzard.WizzNavigationBar
    Friend WithEvents wTree As Vallerix.Cmm.Support.Wizzard.WizzTree
    Friend WithEvents wAxisSelection As Vallerix.Cmm.Support.Wizzard.WizzMotorSelection
    Friend WithEvents wPanelContent As System.Windows.Forms.Panel


End Class
