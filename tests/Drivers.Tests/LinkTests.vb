Imports Vallerix.BrileLin.Driver

' Probe head and hand terminal over their Ethernet links to the stand-in devices on 127.0.0.1.
Public Class LinkTests

    <Fact>
    Public Sub ProbeHeadCommandsOverEthernet()
        Using dev As New PH10Device.PH10Device(0)
            Dim p As New ProbeHead(701)
            Dim s = p.CommunicationSetting
            s.Connection.Type = 1
            s.Connection.Ethernet.IP = "127.0.0.1"
            s.Connection.Ethernet.Port = dev.Port
            p.CommunicationSetting = s
            Dim r As String = Nothing
            ' Before Connect, Send returns -1. After it, 0 means a reply came: V for A45.
            Assert.Equal(-1, p.Send("S", r))
            Assert.True(p.Connect())
            Assert.Equal(0, p.Send("A45", r))
            Assert.Equal("V", r)
            ' Latch commands get no reply from the head and are not waited for.
            Assert.Equal(0, p.Send("LL", r))
            Assert.Equal("", r)
            p.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub HandTerminalCommandsOverEthernet()
        Using dev As New HT400Device.HT400Device(0)
            Dim h As New HandTerminal(702)
            Dim s = h.CommunicationSetting
            s.Connection.Type = 1
            s.Connection.Ethernet.IP = "127.0.0.1"
            s.Connection.Ethernet.Port = dev.Port
            h.CommunicationSetting = s
            Assert.True(h.Connect())
            Dim r As String = Nothing
            ' Each command returns 0 with its own reply: the version string for :$?V and :$AA00
            ' for :$RS00.
            Assert.Equal(0, h.Send(":$?V", r))
            Assert.Equal(":$V01.00", r)
            Assert.Equal(0, h.Send(":$RS00", r))
            Assert.Equal(":$AA00", r)
            h.Disconnect()
        End Using
    End Sub

    ' Two threads sending at once on the probe head or the hand terminal each get the reply to
    ' their own command.
    <Fact>
    Public Sub SendsFromTwoThreadsAtOnceEachGetTheirOwnReply()
        ' Both devices listen on their own local port, and each client is set to connection type 1
        ' on that port, as in the single-link tests.
        Using phDev As New PH10Device.PH10Device(0), htDev As New HT400Device.HT400Device(0)
            Dim p As New ProbeHead(703)
            Dim ps = p.CommunicationSetting
            ps.Connection.Type = 1
            ps.Connection.Ethernet.IP = "127.0.0.1"
            ps.Connection.Ethernet.Port = phDev.Port
            p.CommunicationSetting = ps
            Dim h As New HandTerminal(704)
            Dim hs = h.CommunicationSetting
            hs.Connection.Type = 1
            hs.Connection.Ethernet.IP = "127.0.0.1"
            hs.Connection.Ethernet.Port = htDev.Port
            h.CommunicationSetting = hs
            Assert.True(p.Connect())
            Assert.True(h.Connect())
            ' Each result is the command, the Send return and the reply, so a reply crossed over
            ' to the other thread's command fails the Contains check.
            Dim replies = FromTwoThreads(Function(c)
                                             Dim r As String = Nothing
                                             Return p.Send(c, r) & " " & r
                                         End Function, "A45", "S")
            Assert.All(replies, Sub(r) Assert.Contains(r, {"A45 0 V", "S 0 MA0.0B0.0"}))
            replies = FromTwoThreads(Function(c)
                                         Dim r As String = Nothing
                                         Return h.Send(c, r) & " " & r
                                     End Function, ":$?V", ":$RS00")
            Assert.All(replies, Sub(r) Assert.Contains(r, {":$?V 0 :$V01.00", ":$RS00 0 :$AA00"}))
            p.Disconnect()
            h.Disconnect()
        End Using
    End Sub

    ''' <summary>
    ''' Runs send on two threads, one per command, three times each, and returns the six results.
    ''' Each result starts with its command so the caller can pair it with its reply.
    ''' </summary>
    Private Shared Function FromTwoThreads(send As Func(Of String, String), c1 As String, c2 As String) As List(Of String)
        Dim replies As New List(Of String)
        Dim threads = {c1, c2}.Select(Function(c) New Threading.Thread(
            Sub()
                For n = 1 To 3
                    Dim r = c & " " & send(c)
                    ' List(Of T) is not thread-safe, so both threads add under a lock on the list.
                    SyncLock replies
                        replies.Add(r)
                    End SyncLock
                Next
            End Sub)).ToList()
        threads.ForEach(Sub(t) t.Start())
        threads.ForEach(Sub(t) t.Join())
        ' Both threads are joined first, so all six results are in before the count is checked.
        Assert.Equal(6, replies.Count)
        Return replies
    End Function

    ' The probe head and hand terminal links' TCP client: a connect that fails (device off) stops
    ' the client at once, a later Start connects, and a session the device drops is connected again.
    <Fact>
    Public Sub TcpLinkConnectsAfterAFailedStartAndAfterADroppedSession()
        ' Binding to port 0 gets a free port. The listener is then stopped and recreated on that
        ' port but not started, so the first Start finds nothing listening.
        Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        server.Start()
        Dim port As Integer = CType(server.LocalEndpoint, Net.IPEndPoint).Port
        server.Stop()
        server = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, port)
        Dim c As New Vallerix.TCP.Client.TCPClient()
        Try
            c.Start("127.0.0.1", port)
            Dim t As Date = Date.Now.AddSeconds(3)
            ' Waits up to 3 s for the failed connect to stop the client, after which Started must
            ' be False.
            While c.Started AndAlso Date.Now < t
                Threading.Thread.Sleep(10)
            End While
            Assert.False(c.Started)
            Threading.Thread.Sleep(100)
            ' Two accepts are needed: the first shows the client connects once started again, and
            ' the second shows it reconnects after the server closes the first session.
            server.Start()
            c.Start("127.0.0.1", port)
            Dim session As Net.Sockets.TcpClient = Accepted(server)
            Assert.NotNull(session)
            session.Close()
            session = Accepted(server)
            Assert.NotNull(session)
            session.Close()
        Finally
            ' Stopping both in Finally keeps a failed assert from leaving the client running or
            ' the port bound.
            c.Stop()
            server.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Polls Pending every 10 ms for up to 3 s and returns Nothing on timeout. A missing connection
    ''' then fails the NotNull assert instead of blocking in AcceptTcpClient.
    ''' </summary>
    Private Shared Function Accepted(server As Net.Sockets.TcpListener) As Net.Sockets.TcpClient
        Dim t As Date = Date.Now.AddSeconds(3)
        While Not server.Pending() AndAlso Date.Now < t
            Threading.Thread.Sleep(10)
        End While
        Return If(server.Pending(), server.AcceptTcpClient(), Nothing)
    End Function

End Class
