' Groups the per-mode helpers: it creates one Joystick, one CNC, one Home and one Scan instance
' for the same controller at construction. Its read-only properties hand out those same instances
' to every caller.
Imports Vallerix.Cmm

Public Class Modes
    Inherits CmcHelper

    Private _joystick As Joystick
    Private _cnc As CNC
    Private _home As Home
	Private _stepping As Stepping
	Private _scan As Scan

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
        _joystick = New Joystick(cmc)
        _cnc = New CNC(cmc)
        _home = New Home(cmc)
        _scan = New Scan(cmc)
    End Sub

    ReadOnly Property Joystick() As Joystick
        Get
            Return (_joystick)
        End Get
    End Property

    ReadOnly Property CNC() As CNC
        Get
            Return (_cnc)
        End Get
    End Property

    ReadOnly Property Home() As Home
        Get
            Return (_home)
        End Get
    End Property

	ReadOnly Property Scan() As Scan
		Get
			Return (_scan)
		End Get
	End Property

End Class
