' Holds the socket connection settings (port, host and two timeouts) and keeps them in the SOCKET
' section of an INI-style config file. The constructor picks the file and loads each key, keeping
' the field initial values when the file is absent. Every setter writes a changed value straight
' back to that same file, which is why confFile is fixed in the constructor before any property
' can be assigned.
Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver.Communication
<ComClass(EthernetSettings.ClassId, EthernetSettings.InterfaceId, EthernetSettings.EventsId)> _
Public Class EthernetSettings
  Inherits Settings

  Public Const ClassId As String = "47C8F3AE-93F6-4426-BE7A-05F988C641E9"
  Public Const InterfaceId As String = "D8FCD1AD-7648-4de8-B3F0-93783520A9C9"
  Public Const EventsId As String = "E1F2E729-A86A-468b-A214-F566A9316763"

  Private mPort As Integer = 1027
  Private mHost As String = "203.0.113.99"
  Private mHostTimeout As Integer = 5000
  Private mMCTimeout As Integer = 500

  ''' <summary>
  ''' A Nothing path selects config.ini in the application's directory; any other path is used as
  ''' given and kept in confFile for later writes.
  ''' </summary>
  Public Sub New(ByVal path As String)
    If path Is Nothing Then
      confFile = My.Application.Info.DirectoryPath & "\" & "config.ini"
    Else
      confFile = path
    End If

    'Check for config file existence
    If System.IO.File.Exists(confFile) Then
      ' Each read passes the current field value as the fallback for a missing key.
      mPort = CType(w32GetConfValue(confFile, "SOCKET", "PORT", mPort), Integer)
      mHost = w32GetConfString(confFile, "SOCKET", "HOST", mHost)
      mHostTimeout = CType(w32GetConfValue(confFile, "SOCKET", "HOST_TIMEOUT", mHostTimeout), Integer)
      mMCTimeout = CType(w32GetConfValue(confFile, "SOCKET", "MC_TIMEOUT", mMCTimeout), Integer)
    Else
      ' The defaults stay in memory only; nothing is written to the file until a setter changes a
      ' value.
      Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 201, "Config file does not exist, loading default values, path: " & confFile)
    End If
  End Sub

  Public Property [Port]() As Integer
    Get
      Return mPort
    End Get
    Set(ByVal value As Integer)
      ' Assigning the current value skips the file write, so repeated sets do not touch the file.
      If value <> mPort Then
        mPort = value
        w32SetConfString(confFile, "SOCKET", "PORT", mPort)
      End If
    End Set
  End Property
  Public Property Host() As String
    Get
      Return mHost
    End Get
    Set(ByVal value As String)
      If value <> mHost Then
        mHost = value
        w32SetConfString(confFile, "SOCKET", "HOST", mHost)
      End If
    End Set
  End Property
  Public Property HostTimeout() As Integer
    Get
      Return mHostTimeout
    End Get
    Set(ByVal value As Integer)
      If value <> mHostTimeout Then
        mHostTimeout = value
        w32SetConfString(confFile, "SOCKET", "HOST_TIMEOUT", mHostTimeout)
      End If
    End Set
  End Property
  Public Property MCTimeout() As Integer
    Get
      Return mMCTimeout
    End Get
    Set(ByVal value As Integer)
      If value <> mMCTimeout Then
        mMCTimeout = value
        w32SetConfString(confFile, "SOCKET", "MC_TIMEOUT", mMCTimeout)
      End If
    End Set
  End Property

#Region "Methods"
  ''' <summary>
  ''' Returns only the host, without the port.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return mHost
  End Function
#End Region

End Class
End Namespace
