' Holds the RS232 connection settings and keeps them in an INI file. The constructor loads section
' RS232 over built-in defaults, and each property setter writes its new value back at once through
' the Settings helpers. Reads and writes use the same key names, so a value saved by a setter
' comes back on the next construction. Numbers are read as Doubles by w32GetConfValue and
' converted into the Integer and enum fields.
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver.Communication

  Public Class Rs232Settings

    Inherits Vallerix.BrileLin.Driver.Settings

#Region " Attributes "

    ''' <summary>
    ''' These built-in defaults stay whenever the file or a key is absent.
    ''' </summary>
    Private mPortName As String = "COM1"
    Private mBaudrate As Integer = 38400
    Private mProtocol As Protocols = Protocols.P2
    Private mAutoSearch As Boolean = True
    Private mReadTimeout As Integer = 500
    Private mWriteTimeout As Integer = 500
    Private mReadBufferSize As Integer = 2048
    Private mWriteBufferSize As Integer = 1024
    Private mSerialPortMode As SerialPortModes = SerialPortModes.SPM0

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Nothing selects config.ini in the application's directory; any other path is used as given.
    ''' Each read passes the current default as its fallback, so a missing key leaves that default
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByVal path As String)
      If path Is Nothing Then
        confFile = My.Application.Info.DirectoryPath & "\config.ini"
      Else
        confFile = path
      End If

      If System.IO.File.Exists(confFile) Then
        Dim lKey As String
        Me.mPortName = w32GetConfString(confFile, "RS232", "PORT", mPortName)
        Me.mBaudrate = w32GetConfValue(confFile, "RS232", "BAUDRATE", mBaudrate)
        ' The key text ends in a space, and the Protocol setter writes the same text, so the two
        ' must change together.
        Me.mProtocol = w32GetConfValue(confFile, "RS232", "PROTOCOL ", mProtocol)
        ' The Boolean default becomes "True". After UCase only "TRUE" counts, so "true" turns
        ' AutoSearch on while "1" or "yes" turns it off.
        lKey = UCase(w32GetConfString(confFile, "RS232", "AUTOSEARCH", mAutoSearch))
        If lKey <> "TRUE" Then
          Me.mAutoSearch = False
        Else
          Me.mAutoSearch = True
        End If
        Me.mReadTimeout = w32GetConfValue(confFile, "RS232", "READ_TIMEOUT", mReadTimeout)
        Me.mWriteTimeout = w32GetConfValue(confFile, "RS232", "WRITE_TIMEOUT", mWriteTimeout)
        Me.mSerialPortMode = w32GetConfValue(confFile, "RS232", "SERIAL_PORT_MODE", mSerialPortMode)
        Me.mReadBufferSize = w32GetConfValue(confFile, "RS232", "READ_BUFFER_SIZE", mReadBufferSize)
        Me.mWriteBufferSize = w32GetConfValue(confFile, "RS232", "WRITE_BUFFER_SIZE", mWriteBufferSize)
      Else
        ' Without the file, every default stays and only a warning is traced.
        Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 201, "Config file does not exist, loading default values, path: " & confFile)
      End If

    End Sub

#End Region

#Region " Public Properties "

    Public Property PortName() As String
      Get
        Return mPortName
      End Get
      Set(ByVal Value As String)
        ' Setters skip equal values, so assigning an unchanged setting never touches the file.
        ' WritePrivateProfileString creates the file if it does not exist yet.
        If Value = mPortName Then Exit Property
        mPortName = Value
        w32SetConfString(confFile, "RS232", "PORT", mPortName)
      End Set
    End Property

    Public Property Baudrate() As Integer
      Get
        Return Me.mBaudrate
      End Get
      Set(ByVal Value As Integer)
        If Value = Me.mBaudrate Then Exit Property
        Me.mBaudrate = Value
        ' The Integer is written as text, e.g. 38400 becomes "38400".
        w32SetConfString(confFile, "RS232", "BAUDRATE", mBaudrate)
      End Set
    End Property

    Public Property Protocol() As Protocols
      Get
        Return Me.mProtocol
      End Get
      Set(ByVal Value As Protocols)
        If Value = Me.mProtocol Then Exit Property
        Me.mProtocol = Value
        ' The enum is written as its number, e.g. P2 as "2", which the constructor reads back
        ' numerically.
        w32SetConfString(confFile, "RS232", "PROTOCOL ", mProtocol)
      End Set
    End Property

    Public Property SerialPortMode() As SerialPortModes
      Get
        Return Me.mSerialPortMode
      End Get
      Set(ByVal Value As SerialPortModes)
        If Value = Me.mSerialPortMode Then Exit Property
        Me.mSerialPortMode = Value
        w32SetConfString(confFile, "RS232", "SERIAL_PORT_MODE", mSerialPortMode)
      End Set
    End Property

    Public Property AutoSearch() As Boolean
      Get
        Return Me.mAutoSearch
      End Get
      Set(ByVal Value As Boolean)
        If Value = Me.mAutoSearch Then Exit Property
        Me.mAutoSearch = Value
        ' This is written as "True" or "False", which matches the UCase check in the constructor.
        w32SetConfString(confFile, "RS232", "AUTOSEARCH", mAutoSearch)
      End Set
    End Property

    Public Property ReadTimeout() As Integer
      Get
        Return Me.mReadTimeout
      End Get
      Set(ByVal Value As Integer)
        If Value = Me.mReadTimeout Then Exit Property
        Me.mReadTimeout = Value
        w32SetConfString(confFile, "RS232", "READ_TIMEOUT", mReadTimeout)
      End Set
    End Property

    Public Property WriteTimeout() As Integer
      Get
        Return Me.mWriteTimeout
      End Get
      Set(ByVal Value As Integer)
        If Value = Me.mWriteTimeout Then Exit Property
        Me.mWriteTimeout = Value
        w32SetConfString(confFile, "RS232", "WRITE_TIMEOUT", mWriteTimeout)
      End Set
    End Property

    Public Property ReadBufferSize() As Integer
      Get
        Return Me.mReadBufferSize
      End Get
      Set(ByVal Value As Integer)
        If Value = Me.mReadBufferSize Then Exit Property
        Me.mReadBufferSize = Value
        w32SetConfString(confFile, "RS232", "READ_BUFFER_SIZE", mReadBufferSize)
      End Set
    End Property

    Public Property WriteBufferSize() As Integer
      Get
        Return Me.mWriteBufferSize
      End Get
      Set(ByVal Value As Integer)
        If Value = Me.mWriteBufferSize Then Exit Property
        Me.mWriteBufferSize = Value
        w32SetConfString(confFile, "RS232", "WRITE_BUFFER_SIZE", mWriteBufferSize)
      End Set
    End Property

#End Region

#Region " ToString Property "

    ''' <summary>
    ''' Port and baud rate are joined by a comma, giving "COM1,38400" with the defaults.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return Me.mPortName & "," & Me.mBaudrate
    End Function

#End Region

  End Class

End Namespace
