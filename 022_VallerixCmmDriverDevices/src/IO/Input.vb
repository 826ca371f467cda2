' Represents an input item: an ItemBase bound to a controller, adding nothing beyond the base
' class and the IInput contract.
Imports Vallerix.Cmm.Driver.[Interface]
Imports Vallerix.BrileLin.Driver

Namespace IO

	''' <summary>
	''' An input item.
	''' </summary>
    Public Class Input
        Inherits ItemBase
        Implements IInput

		''' <exclude></exclude>
        Public Sub New(ByVal controller As BrileLin.Driver.Controller)
            MyBase.New(controller)
        End Sub
    End Class

End Namespace
