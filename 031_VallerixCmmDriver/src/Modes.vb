Namespace Vallerix.Cmm.Driver
''' <summary>
''' Root object that groups the mode settings for COM clients.
''' </summary>
<Microsoft.VisualBasic.ComClass(Modes.ClassId, Modes.InterfaceId, Modes.EventsId)> Public Class Modes
    Inherits CmcHelper
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "547032E0-0554-43bb-A156-1B93A19FF8AF"
    Public Const InterfaceId As String = "9995BEE6-BD16-42a7-8A6C-781D3D895204"
    Public Const EventsId As String = "126E489B-6A12-4b6f-AFDA-2FF7974B2424"
#End Region

    ''' <summary>
    ''' Each child is created once here and is handed the same controller, so every client gets the
    ''' same instances and all their settings reach that one controller.
    ''' </summary>
    Public Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
        _joystick = New Joystick(controller)
        _cnc = New CNC(controller)
        _home = New Home(controller)
        _scan = New Scan(controller)
    End Sub

#Region "COM Interface Funktions"
    Private _joystick As Joystick
    ''' <summary>
    ''' The returned instance is never replaced after construction, so references that clients hold
    ''' stay valid.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(1)> Public ReadOnly Property Joystick() As Joystick
        Get
            Return _joystick
        End Get
    End Property

    Private _cnc As CNC
    <System.Runtime.InteropServices.DispId(2)> Public ReadOnly Property CNC() As CNC
        Get
            Return _cnc
        End Get
    End Property

    Private _home As Home
    <System.Runtime.InteropServices.DispId(3)> Public ReadOnly Property Home() As Home
        Get
            Return _home
        End Get
    End Property

    Private _stepping As Stepping

    Private _scan As Scan
    <System.Runtime.InteropServices.DispId(4)> Public ReadOnly Property Scan() As Scan
        Get
            Return _scan
        End Get
    End Property
#End Region

End Class
End Namespace
