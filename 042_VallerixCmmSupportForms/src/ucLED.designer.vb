<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLED
    Inherits System.Windows.Forms.UserControl

    'Die Komponente überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten ist mit dem Code-Editor nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Vordergrund = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Vordergrund
        '
        Me.Vordergrund.BackColor = System.Drawing.Color.Red
        Me.Vordergrund.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Vordergrund.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Vordergrund.ForeColor = System.Drawing.Color.Black
        Me.Vordergrund.Location = New System.Drawing.Point(0, 0)
        Me.Vordergrund.Name = "Vordergrund"
        Me.Vordergrund.Size = New System.Drawing.Size(24, 26)
        Me.Vordergrund.TabIndex = 0
        '
        'ucLED
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.Vordergrund)
        Me.Name = "ucLED"
        Me.Size = New System.Drawing.Size(24, 26)
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Vordergrund As System.Windows.Forms.Label

End Class
