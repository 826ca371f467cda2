' Driver-specific exception whose constructors pass the message and inner exception straight to
' System.Exception.
Option Explicit On
Option Strict On

Namespace Vallerix.BrileLin.Driver
Public Class Exception
    Inherits System.Exception
    Public Sub New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
End Namespace
