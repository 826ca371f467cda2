<Collection("host")>
Public Class ProbeTests
    Private ReadOnly host As HostFixture
    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub
    <Fact>
    Public Sub Probe()
        Dim dir = IO.Path.GetDirectoryName(GetType(ProbeTests).Assembly.Location)
        Dim asm = Reflection.Assembly.LoadFrom(IO.Path.Combine(dir, "Vallerix.Cmm.Support.Wizzard.dll"))
        Dim msg = ""
        For Each t In asm.GetTypes()
            If t.IsSubclassOf(GetType(Vallerix.Services.Service)) Or t.IsSubclassOf(GetType(Vallerix.Cmm.Support.Services.ServiceUI)) Then
                Try
                    Activator.CreateInstance(t)
                Catch ex As Exception
                    msg &= t.Name & ": " & ex.ToString()
                End Try
            End If
        Next
        Assert.Equal("", msg)
    End Sub
End Class
