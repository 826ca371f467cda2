' Base for per-feature helpers such as CNC. The constructor caches the Cmc and the controller it
' exposes at that moment, and each protected method forwards one read or write straight to that
' controller. The Double and Integer overloads come in ParamArray forms that take several variable
' names, or alternating names and values, in one call.
Imports Vallerix.BrileLin.Driver

Public MustInherit Class CmcHelper
#Region " Members "

    Protected _controller As Controller
    Protected _cmc As Cmc

#End Region
#Region " Constructor "

    ''' <summary>
    ''' The controller is read only once, so a helper built before the Cmc has its controller, or
    ''' kept after the Cmc unloads, still uses the reference taken here.
    ''' </summary>
    Public Sub New(ByRef cmc As Cmc)
        Me._cmc = cmc
        Me._controller = cmc.Controller
    End Sub

#End Region

#Region "Methods"

#Region "SendCommand"


    Protected Function [Send](ByVal command As String) As String
        Return Me._controller.Send(command)
    End Function

#End Region

#Region "Query double"

    Protected Function SendQuery(ByVal variable As String) As Double
        Return Me._controller.SendQuery(variable)
    End Function

    Protected Function SendQuery(ByVal ParamArray vars() As String) As Double()
        Return Me._controller.SendQuery(vars)
    End Function

#End Region

#Region "Assigment double"

    Protected Function [SendAssignment](ByVal variable As String, ByVal value As Double) As String
        Return Me._controller.SendAssignment(variable, value)
    End Function

    Protected Function [SendAssignment](ByVal ParamArray vars() As Object) As String()
        Return Me._controller.SendAssignment(vars)
    End Function

#End Region

#Region "Query integer"

    Protected Function SendQueryInt(ByVal variable As String) As Integer
        Return Me._controller.SendQueryInt(variable)
    End Function

    Protected Function SendQueryInt(ByVal ParamArray vars() As String) As Integer()
        Return Me._controller.SendQueryInt(vars)
    End Function

#End Region

#Region "Assigment integer"

    ''' <summary>
    ''' Shares the SendAssignment name but calls SendAssignmentInt, so an Integer argument picks
    ''' integer assignment and a Double argument picks the overload above.
    ''' </summary>
    Protected Function [SendAssignment](ByVal variable As String, ByVal value As Integer) As String
        Return Me._controller.SendAssignmentInt(variable, value)
    End Function

    Protected Function [SendAssignmentInt](ByVal ParamArray vars() As Object) As String()
        Return Me._controller.SendAssignmentInt(vars)
    End Function

#End Region

#End Region

#Region " Properties "

    Protected ReadOnly Property Controller() As Controller
        Get
            Return Me._controller
        End Get
    End Property

    Protected ReadOnly Property TalkCmc() As Cmc
        Get
            Return Me._cmc
        End Get
    End Property

#End Region

End Class
