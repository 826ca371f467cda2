<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardHome
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents gbXYZ As System.Windows.Forms.GroupBox
    Friend WithEvents gbR As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents gbM11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents gbM12 As System.Windows.Forms.GroupBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents nudM12Vel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents btM12Home As System.Windows.Forms.Button
    Friend WithEvents btM11Home As System.Windows.Forms.Button
    Friend WithEvents gbX2Y2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbHomeProcedure As System.Windows.Forms.ComboBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents lblSettlingTime As System.Windows.Forms.Label
    Friend WithEvents lblOffsetRefMarks As System.Windows.Forms.Label
    Friend WithEvents nudSettlingTime As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudOffsetRefMarks As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lblOffsetRefMarksU As System.Windows.Forms.Label
    Friend WithEvents lblSettlingTimeU As System.Windows.Forms.Label
    Friend WithEvents lblDiffRefMarks As System.Windows.Forms.Label
    Friend WithEvents lblDiffRefMarksU As System.Windows.Forms.Label
    Friend WithEvents txtDiffRefMarks As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxErrorDiff As System.Windows.Forms.Label
    Friend WithEvents nudMaxErrorDiff As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lblMaxErrorDiffU As System.Windows.Forms.Label
    Friend WithEvents lblM12HomeFlag As System.Windows.Forms.Label
    Friend WithEvents lblM12Homed As System.Windows.Forms.Label
    Friend WithEvents lblM11HomeFlag As System.Windows.Forms.Label
    Friend WithEvents lblM11Homed As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents nudM11HomeVelSlow As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents nudM12HomeVelSlow As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents lblTheoreticalDistance As System.Windows.Forms.Label
    Friend WithEvents lblTheoreticalDistanceR As System.Windows.Forms.Label
End Class
