Namespace IO

    ''' <summary>
    ''' An output item.
    ''' </summary>
    Public Class Output
        Inherits ItemBase
        Implements IOutput

		''' <exclude></exclude>
        Public Sub New(ByVal controller As BrileLin.Driver.Controller)
            ' Only passes the controller on. All behaviour comes from ItemBase.
            MyBase.New(controller)
        End Sub

    End Class

End Namespace
