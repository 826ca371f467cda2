' An exception carrying a controller error code, its name and the offending command, all folded
' into the message text. The second constructor also keeps the causing exception as
' InnerException.
Imports System
Namespace Communication
  ''' <summary>
  ''' Bracketed so the class can be named Exception. Inside Communication, an unqualified Exception
  ''' refers to this class rather than System.Exception.
  ''' </summary>
  Public Class [Exception]
    Inherits System.Exception

    Private _code As Integer
    Private _name As String
    Private _command As String

    Public Sub New(ByVal code As Integer, ByVal name As String, ByVal command As String)
      ' For code 5, name "Timeout" and command "P1", the message is "Error:", a line break, "5
      ' Timeout", a line break, then "Command: P1".
      MyBase.New("Error:" & vbCrLf & code & " " & name & vbCrLf & "Command: " & command) : _code = code : _name = name : _command = command
    End Sub
    Public Sub New(ByVal code As Integer, ByVal name As String, ByVal command As String, ByVal innerException As System.Exception)
      MyBase.New("Error:" & vbCrLf & code & " " & name & vbCrLf & "Command: " & command, innerException) : _code = code : _name = name : _command = command
    End Sub

    Public ReadOnly Property Code() As Integer
      Get
        Return _code
      End Get
    End Property
    Public ReadOnly Property Name() As String
      Get
        Return _name
      End Get
    End Property
    Public ReadOnly Property Command() As String
      Get
        Return _command
      End Get
    End Property
  End Class
End Namespace
