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

    ''' <summary>Runs the action while a timer closes the message boxes it shows; returns how many.</summary>
    Public Shared Function ClosingMessageBoxes(ByVal action As Action) As Integer
        Dim closed As Integer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If f.GetType().Name.Contains("MessageBox") Then f.Close() : closed += 1
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
        End Try
        Return closed
    End Function

    ''' <summary>Clicks a button whatever its form's focus state.</summary>
    Public Shared Sub Click(ByVal parent As Control, ByVal name As String)
        Dim b = parent.Controls.Find(name, True)(0)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, New Object() {EventArgs.Empty})
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Pumps messages until the condition holds or the seconds are over.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do Until condition()
            If sw.Elapsed.TotalSeconds > seconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
    End Sub
End Class

<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class
