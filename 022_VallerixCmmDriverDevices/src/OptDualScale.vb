''' <summary>
''' Reads and writes the dual-scale mode as controller variable P388, converting between the enum
''' and its number.
''' </summary>
Public Class OptDualScale
    Inherits CmcHelper


    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    Public Property Mode() As DualScaleModes
        Get
            Return SendQuery("P388")
        End Get
        Set(ByVal value As DualScaleModes)
            SendAssignment("P388", value)
        End Set
    End Property


End Class
