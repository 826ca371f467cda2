''' <summary>
''' Lists UMAC devices found by a UDP network scan and lets the user edit one of them in a dialog.
''' Scan_Click opens the UDP port through UMAC and asks it for a text buffer of records, one per
''' line. It adds each record to grid as a tab-separated row. Double-clicking a row splits it into
''' fields, loads them into one reused Popup and copies the popup's Status back to the status label.
''' Closing the form closes the UDP port again.
''' </summary>
Public Class IpSetupGui
    Private _popup As New Popup()
    Public Shared source As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name
    ''' <summary>
    ''' Passed as the version argument of every trace event written here.
    ''' </summary>
    Public Shared version As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' Event ids are offsets from this base: 20001 when the port fails to open, 20002 when the scan
    ''' fails.
    ''' </summary>
    Public Shared baseId As Integer = 20000

    <STAThread()> _
    Public Shared Sub Main()

        Application.Run(My.Forms.IpSetupGui)

    End Sub

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub bExit_Click(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) _
            Handles bExit.Click

        Me.Close()

    End Sub

    Private Sub IpSetupGui_FormClosing(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.FormClosingEventArgs) _
            Handles Me.FormClosing

        Dim ret As Integer
        Cursor.Current = Cursors.WaitCursor
        ' Runs on every close, even if no scan ever opened the port.
        ret = UMAC.UmacCloseUDP()

    End Sub

    Private Sub IpSetupGui_Load(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) _
            Handles Me.Load

        Me.Text = "UMAC/COM 100 IP Selector"
    End Sub

    Private Sub grid_DoubleClick(sender As Object, e As System.EventArgs) Handles grid.DoubleClick

        If grid.SelectedItem <> Nothing Then

            Dim rec() As String = Split(grid.SelectedItem, vbTab)
            ' Pads the row to exactly four fields, so a short row such as "a" + vbTab + "b" leaves
            ' rec(2) and rec(3) as Nothing instead of throwing. Convert.ToInt32 turns Nothing into
            ' 0, which shows as a blank port.
            ReDim Preserve rec(3)

            _popup.Tag = rec(0)
            _popup.netmask.Text = rec(1)
            _popup.ipaddr.Text = rec(2)
            If Convert.ToInt32(rec(3)) = 0 Then
                _popup.port.Text = ""
            Else
                _popup.port.Text = rec(3)
            End If
            ' Blocks until the dialog closes, so Status is read only after the user is done.
            _popup.ShowDialog()
            Me.status.Text = _popup.Status

        End If

    End Sub

    Private Sub Scan_Click(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) _
            Handles Scan.Click

        Dim ex As String = ""
        Dim rec As String
        Dim ret As Integer
        ' Fixed 255-character buffer that UmacUDPGetComms fills. The null padding after the last
        ' vbLf is never parsed.
        Dim Comms As String = New String(vbNullChar, 255)
        Dim CurPos, CrPos As Int16

        grid.Items.Clear()

        Dim thisCursor As Cursor
        thisCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try
            ret = UMAC.UmacOpenUdp()
        Catch ex2 As Exception
            ex = ex2.Message
        End Try
        Cursor.Current = thisCursor

        If ex <> "" Then

            status.Text = "Not able to open UDP communication port: exc = " & ex
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 1, "Not able to open UDP communication port: exc = " & ex)

        ElseIf ret < 0 Then

            status.Text = "Not able to open UDP communication port: ret = " & ret
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 1, "Not able to open UDP communication port: ret = " & ret)

        Else

            thisCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Try
                ret = UMAC.UmacUDPGetComms(Comms)
            Catch ex2 As Exception
                ex = ex2.Message
            End Try
            Cursor.Current = thisCursor

            If ex <> "" Then

                status.Text = "Network scan failed: exc = " & ex
                Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 2, "Network scan failed: exc = " & ex)

            ElseIf ret >= 0 Then

                CurPos = 1
                CrPos = InStr(CurPos, Comms, vbLf)
                Do Until (CrPos <= 0)

                    ' For the record "A" + vbTab + "B" + vbTab + "C" + vbTab + "0" + vbLf starting
                    ' at 1, CrPos is 8 and rec holds 7 characters.
                    rec = Mid(Comms, CurPos, CrPos - CurPos)
                    ' A trailing zero port field is cut off. In the example, length 8-2-1=5 keeps
                    ' "A" + vbTab + "B" + vbTab + "C", so the popup later shows the port blank.
                    If rec.EndsWith(vbTab + "0") Then rec = Mid(Comms, CurPos, (CrPos - 2) - CurPos)
                    grid.Items.Add(rec)
                    CurPos = CrPos + 1
                    CrPos = InStr(CurPos, Comms, vbLf)

                Loop

                status.Text = "Network successfully scanned: ret = " & ret

            Else

                ' Keeps the scan's code because ret is reused for the error-name lookup. If that
                ' lookup fails, s is appended as returned.
                Dim err_ret As Integer = ret
                Dim s As String = Nothing
                Try
                    ret = UMAC.UmacUDPGetErrorName(err_ret, s)
                Catch ex2 As Exception
                    ex = ex2.Message
                End Try
                If ret >= 0 Then s = " error = " & s

                status.Text = "Network scan failed: ret = " & err_ret & s

                Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 2, "Network scan failed: ret = " & err_ret & s)

            End If

        End If

    End Sub

End Class
