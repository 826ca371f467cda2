Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Namespace Vallerix.BrileLin.Driver.Communication
''' <summary>
''' ComClass exposes this exception to COM, using the three constants below as its class, interface
''' and events identifiers.
''' </summary>
<ComClass(Exception.ClassId, Exception.InterfaceId, Exception.EventsId)> _
Public Class Exception
  Inherits System.Exception

  ''' <summary>
  ''' COM clients find the class through these fixed GUIDs, so registered clients rely on their
  ''' values staying unchanged.
  ''' </summary>
  Public Const ClassId As String = "1ECE504F-814F-4c2d-B072-136D188B160B"
  Public Const InterfaceId As String = "6DC4E1A8-BA93-468d-AF77-3DD323774259"
  Public Const EventsId As String = "49A65221-884C-4e7d-863C-52D57F7B192C"


  ''' <summary>
  ''' The constructors set these three fields and nothing else changes them, so the read-only
  ''' properties always match the message text.
  ''' </summary>
  Private _code As Integer
  Private _name As String
  Private _command As String

  Public Sub New(ByVal code As Integer, ByVal name As String, ByVal command As String)
    ' The message holds three lines: code 5, name "Timeout" and command "P1" give "Communication
    ' Error", "Error: 5 Timeout" and "Command: P1". The same values are also kept in the read-only
    ' properties.
    MyBase.New("Communication Error" & vbNewLine & "Error: " & CStr(code) & " " & name & vbNewLine & "Command: " & command)
    _code = code
    _name = name
    _command = command
  End Sub

  ''' <summary>
  ''' Builds the same three-line message as the first constructor and also passes the caught
  ''' exception on as InnerException, so handlers can reach the original cause.
  ''' </summary>
  Public Sub New(ByVal code As Integer, ByVal name As String, ByVal command As String, ByVal innerException As System.Exception)
    MyBase.New("Communication Error" & vbNewLine & "Error: " & CStr(code) & " " & name & vbNewLine & "Command: " & command, innerException)
    _code = code
    _name = name
    _command = command
  End Sub

#Region "Properties"
  ''' <summary>
  ''' Returns the same number that appears after "Error:" in the message.
  ''' </summary>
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
#End Region

End Class
End Namespace
