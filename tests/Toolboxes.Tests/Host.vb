Imports Vallerix.Services

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The support application as its start joins it: the host window with the driver services on the
''' OffLine controller and the toolboxes found beside it.
''' </summary>
Public Class HostFixture
    Implements IDisposable
    Public ReadOnly Form As New Vallerix.Cmm.Support.MainForm

    Public Sub New()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Shared Function Running(Of T)() As T
        Return CType(Service.Service_GetRunningService(GetType(T)), T)
    End Function

    ''' <summary>Calls a private member of the toolbox, as its own buttons do.</summary>
    Public Shared Function Call_(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim types = args.Select(Function(a) a.GetType()).ToArray()
        Return target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, types, Nothing).Invoke(target, args)
    End Function

    Public Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(target)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
    End Sub
End Class

<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class
