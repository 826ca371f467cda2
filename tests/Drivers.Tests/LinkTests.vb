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
            Assert.Equal(0, h.Send(":$?V", r))
            Assert.Equal(":$V01.00", r)
            Assert.Equal(0, h.Send(":$RS00", r))
            Assert.Equal(":$AA00", r)
            h.Disconnect()
        End Using
    End Sub

End Class
