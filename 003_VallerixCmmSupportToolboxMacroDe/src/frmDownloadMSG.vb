''' <summary>
''' Progress window shown while a macro file loads: the loader reads cancel and sets Procent.
''' </summary>
Public Class frmDownloadMSG
    Inherits Form

    ''' <summary>
    ''' Only the Cancel button sets this flag, and nothing here clears it, so the loader must poll
    ''' it and reset it if needed.
    ''' </summary>
    Public cancel As Boolean
    Private pbProgress As New ProgressBar
    Private WithEvents bCancel As New Button

    Public Sub New()
        Text = "Loading..."
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ClientSize = New Size(300, 70)
        pbProgress.SetBounds(10, 10, 280, 20)
        bCancel.SetBounds(110, 38, 80, 24)
        bCancel.Text = "Cancel"
        Controls.Add(pbProgress)
        Controls.Add(bCancel)
    End Sub

    Public Property Procent() As Integer
        Get
            Return pbProgress.Value
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to the bar's default 0 to 100 range, so 150 shows as 100 and -5
            ' as 0 instead of the ProgressBar throwing.
            pbProgress.Value = System.Math.Max(0, System.Math.Min(100, value))
        End Set
    End Property

    Private Sub bCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bCancel.Click
        cancel = True
    End Sub
End Class
