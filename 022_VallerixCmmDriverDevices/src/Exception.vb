''' <summary>
''' Driver exception type whose constructors only pass message and inner exception through to
''' System.Exception.
''' </summary>
Public Class Exception
    Inherits System.Exception

    ''' <summary>
    ''' Hands the Cmc to CmcHelper, which caches it and its controller, so every property below
    ''' reads and writes that controller on each access; nothing is cached in this class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
