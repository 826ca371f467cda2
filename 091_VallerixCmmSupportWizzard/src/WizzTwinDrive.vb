Imports Vallerix.Cmm.Driver.Devices

''' <summary>
''' On a page of a twin-driven axis: whether the twin motor (TwinMotor) runs together with the
''' selected one.
''' </summary>
Public Class WizzTwinDrive
    Inherits UserControl

    Public cbTwinDriveEnable As New CheckBox With {.Dock = DockStyle.Fill, .Text = "Twin"}
    Private _twinMotor As CmcMotors = CmcMotors.NONE

    Public Sub New()
        Controls.Add(cbTwinDriveEnable)
    End Sub

    Public Property TwinMotor() As CmcMotors
        Get
            Return _twinMotor
        End Get
        Set(ByVal value As CmcMotors)
            _twinMotor = value
            cbTwinDriveEnable.Text = "Twin " & value.ToString
            Visible = value <> CmcMotors.NONE
            If value = CmcMotors.NONE Then cbTwinDriveEnable.Checked = False
        End Set
    End Property

    Public ReadOnly Property TwinDriveEnabled() As Boolean
        Get
            Return _twinMotor <> CmcMotors.NONE AndAlso cbTwinDriveEnable.Checked
        End Get
    End Property
End Class
