Imports System.Diagnostics
Imports Vallerix.Diagnostics
Imports Xunit

''' <summary>
''' Each test uses its own UDP port (11042, 11043, 11044), so a listener left open by one test
''' cannot take another's traces.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' Searches the whole control tree and casts the first match; it throws if no control has the
    ''' name or the control is of another type.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub PumpUntil(condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        ' Pumps window messages so the form can show incoming text. After 5 s it stops without
        ' failing, and the caller's assertion reports the timeout.
        While Not condition() AndAlso watch.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub ShowsTracesSentByTheUdpListener()
        Dim form As New Vallerix.Diagnostics.TraceViewer.Main()
        form.Show()
        Dim port = Find(Of TextBox)(form, "tbPort")
        port.Text = "11042"
        Dim start = Find(Of CheckBox)(form, "CheckBoxEnabled")
        start.Checked = True
        Try
            Dim listener As New TraceListenerUdp("127.0.0.1:11042")
            listener.WriteLine("axis homed")
            Dim text = Find(Of TextBox)(form, "tbText")
            PumpUntil(Function() text.Text.Contains("axis homed"))
            ' The viewer marks the line end of a received trace as <LF>.
            Assert.Contains("axis homed<LF>", text.Text)
            Assert.Contains("Bytes Received: ", Find(Of Label)(form, "LabelBytesReceived").Text)
            ' Stops inside the Try so the Save check sees the stopped state. The Finally stops
            ' again in case an assertion failed before this line.
            start.Checked = False
            Assert.True(Find(Of Button)(form, "ButtonSave").Enabled)
        Finally
            start.Checked = False
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PortThatIsNoNumberFallsBackToTheDefault()
        Dim form As New Vallerix.Diagnostics.TraceViewer.Main()
        form.Show()
        Dim port = Find(Of TextBox)(form, "tbPort")
        port.Text = "x"
        Dim start = Find(Of CheckBox)(form, "CheckBoxEnabled")
        ' A port text that is no number is replaced with 11000 when listening starts.
        start.Checked = True
        start.Checked = False
        form.Close()
        Assert.Equal("11000", port.Text)
    End Sub

    <Fact>
    Public Sub StopAfterAStartOnABusyPort()
        ' A program holding the port without sharing it.
        Using busy As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp) With {.ExclusiveAddressUse = True}
            busy.Bind(New Net.IPEndPoint(Net.IPAddress.Any, 11043))
            Dim form As New Vallerix.Diagnostics.TraceViewer.Main()
            form.Show()
            Find(Of TextBox)(form, "tbPort").Text = "11043"
            Dim start = Find(Of CheckBox)(form, "CheckBoxEnabled")
            ' Binding fails because the port is held exclusively, and the SocketException comes
            ' out of the Checked setter.
            Assert.Throws(Of Net.Sockets.SocketException)(Sub() start.Checked = True)
            start.Checked = False
            ' After the failed start, Stop must still make the port box editable again.
            Assert.True(Find(Of TextBox)(form, "tbPort").Enabled)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub StopRightAfterATraceStillShowsIt()
        Dim form As New Vallerix.Diagnostics.TraceViewer.Main()
        form.Show()
        Find(Of TextBox)(form, "tbPort").Text = "11044"
        Dim start = Find(Of CheckBox)(form, "CheckBoxEnabled")
        start.Checked = True
        Dim listener As New TraceListenerUdp("127.0.0.1:11044")
        listener.WriteLine("probe touched")
        ' The text thread hands the trace on while the window is busy, then Stop is pressed.
        Threading.Thread.Sleep(300)
        Dim watch = Stopwatch.StartNew()
        start.Checked = False
        ' Stop must return within 1 s although a trace is still being handed on, and the trace
        ' must still appear afterwards.
        Assert.True(watch.ElapsedMilliseconds < 1000)
        Dim text = Find(Of TextBox)(form, "tbText")
        PumpUntil(Function() text.Text.Contains("probe touched"))
        Assert.Contains("probe touched", text.Text)
        form.Close()
    End Sub
End Class
