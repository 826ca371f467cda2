''' <summary>
''' Event data carrying one Boolean, fixed at construction and read back through SingleShot.
''' </summary>
Public Class SingleShotEventArgs
    Inherits System.EventArgs

    Private _singleShot As Boolean

    Sub New(ByVal singleShot As Boolean)
        Me._singleShot = singleShot
    End Sub

    ReadOnly Property SingleShot() As Boolean
        Get
            Return _singleShot
        End Get
    End Property
End Class
