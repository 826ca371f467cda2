' Dialog that sends the IP address, netmask and port typed by the user, together with the MAC
' address held in the form's Tag, to the controller over UDP through UmacUDPSetComm. Save_Click
' writes a result message to status_text, which the caller reads through Status. When the call
' returns without an exception, the dialog closes with OK. When it throws, the dialog stays open,
' the message is recorded and an error trace event with id baseId + 1 is written. bExit closes the
' dialog with Cancel.
Partial Friend Class Popup
	Inherits System.Windows.Forms.Form

    Public Shared source As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    Public Shared baseId As Integer = 20000

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub bExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bExit.Click


        Me.DialogResult = DialogResult.Cancel

    End Sub
    Private Sub Save_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Save.Click
        Dim s_exc As String = ""
        Dim ret As Integer
        Dim ipaddr As String
        Dim subnet As String
        Dim macaddr As String
        Dim port As String
        Dim saved_cursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ipaddr = StrDup(255, Chr(0))
        subnet = StrDup(255, Chr(0))
        port = StrDup(255, Chr(0))
        macaddr = StrDup(255, Chr(0))
        ipaddr = Me.ipaddr.Text
        subnet = Me.netmask.Text
        port = Me.port.Text
        ' The MAC address is not typed by the user but read from Tag, which whoever opens the form
        ' must set before Save is clicked.
        macaddr = Me.Tag

        ' An empty port field is sent as "0", so the port number becomes 0.
        If port.Length = 0 Then
            port = "0"
        End If
        Try
            ret = UmacUDPSetComm(ipaddr, subnet, macaddr, port)
        Catch excep As Exception
            s_exc = excep.Message
        End Try

        If s_exc <> "" Then
            status_text = "Could not save the addresses: exc = " + s_exc
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType().FullName, version, TraceEventType.Error, baseId + 1, "Could not save the addresses: exc = " + s_exc)
        Else

            ' A negative ret is a failure code from the library, yet the dialog still closes with
            ' OK, so the caller must check Status to tell success from failure.
            If ret < 0 Then
                status_text = "Could not save the addresses: ret = " + CStr(ret)
            Else
                status_text = "Addresses successfully saved: ret = " + CStr(ret)
            End If

            Me.DialogResult = DialogResult.OK

            System.Windows.Forms.Cursor.Current = saved_cursor
        End If

    End Sub

    Dim status_text As String

    Public Property Status() As String
        Get
            Status = status_text
        End Get
        Set(ByVal Value As String)
            status_text = Value
        End Set
    End Property

End Class
