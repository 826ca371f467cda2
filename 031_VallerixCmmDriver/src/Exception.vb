' Driver-specific exception with three constructors that pass straight to System.Exception. Its
' bracketed name makes an unqualified Exception inside this namespace, as in Axis, mean this
' class.
Option Strict On
Option Explicit On

Namespace Vallerix.Cmm.Driver
    Public Class [Exception]

        Inherits System.Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, _
                       ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
