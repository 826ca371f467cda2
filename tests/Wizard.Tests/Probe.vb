Public Class ProbeTests
    <Fact>
    Public Sub Probe()
        Dim asm = Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ProbeTests).Assembly.Location), "Vallerix.Cmm.Support.Wizzard.dll"))
        Try
            For Each t In asm.GetTypes()
            Next
            Dim w = Activator.CreateInstance(asm.GetType("Vallerix.Cmm.Support.Wizzard.Wizzard"))
        Catch ex As Reflection.ReflectionTypeLoadException
            Throw New Exception(String.Join(";", ex.LoaderExceptions.Select(Function(x) x.Message).Distinct()))
        End Try
    End Sub
End Class
