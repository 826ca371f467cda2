' Keeps per-user serial-port settings in the .NET ApplicationSettingsBase store and exposes each
' one as a typed property over the store's string-keyed indexer. Rs232Settings holds the general
' line parameters. PmacRs232Settings inherits them, adds protocol, port-mode and auto-search
' values, and shadows Default so that each class hands out its own shared, synchronized instance.
' Several integer settings encode enumeration members by number, as their descriptions list, and
' the enums at the end name the protocol, port mode, controller model and option level. Nothing
' here calls Save, so changed values are persisted only when a caller does.
Imports System.ComponentModel

Namespace Communication

    ''' <summary>
    ''' Unknown is fixed at -1 and VB numbers later members one higher than the previous member, so
    ''' P0 through P3 are 0 through 3.
    ''' </summary>
    Public Enum Protocols
        Unknown = -1
        P0
        P1
        P2
        P3
    End Enum

    ''' <summary>
    ''' Numbered like Protocols: Unknown is -1, then SPM0 through SPM3 are 0 through 3.
    ''' </summary>
    Public Enum SerialPortModes
        Unknown = -1
        SPM0
        SPM1
        SPM2
        SPM3
    End Enum

    ''' <summary>
    ''' Each property reads and writes a store entry keyed by its own name, so access always goes
    ''' through the store and never through a backing field.
    ''' </summary>
    Public Class Rs232Settings
        Inherits System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Created once, when the type is initialized, and wrapped by Synchronized so that threads
        ''' sharing Default access the settings one at a time.
        ''' </summary>
        Private Shared defaultInstance As Rs232Settings = _
            CType(System.Configuration.ApplicationSettingsBase.Synchronized( _
                    New Rs232Settings()), Rs232Settings)

        Public Shared ReadOnly Property [Default]() As Rs232Settings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' UserScopedSetting makes the value writable and kept per user, and the store falls back
        ''' to the DefaultSettingValue string when nothing is saved. DefaultValue, Description and
        ''' Browsable(False) only affect designers and property grids, and the last one hides the
        ''' value from them.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("COM1"), _
         DefaultValue("COM1")> _
        <Description("PORT")> _
        Public Property PortName() As String
            Get
                ' The indexer returns Object and CType unboxes it. The key has to match the
                ' property name, because the base class finds settings by name, so renaming the
                ' property alone makes the lookup fail.
                Return CType(Me("PortName"), String)
            End Get
            Set(ByVal value As String)
                Me("PortName") = value
            End Set
        End Property

        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("115200"), _
         DefaultValue(115200)> _
        <Description("BAUDRATE")> _
        Public Property Baudrate() As Integer
            Get
                Return CType(Me("Baudrate"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Baudrate") = value
            End Set
        End Property

        ''' <summary>
        ''' The listed codes match the numeric values of System.IO.Ports.Parity, so a direct cast
        ''' keeps their meaning. No range check is done here, and any integer is stored.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("0"), _
         DefaultValue(0)> _
        <Description("Parity: 0-None, 1-Odd, 2-Even, 3-Mark, 4-Space")> _
        Public Property Parity() As Integer
            Get
                Return CType(Me("Parity"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Parity") = value
            End Set
        End Property

        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("8"), _
         DefaultValue(8)> _
        <Description("Data bits")> _
        Public Property DataBits() As Integer
            Get
                Return CType(Me("DataBits"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DataBits") = value
            End Set
        End Property

        ''' <summary>
        ''' Codes match System.IO.Ports.StopBits numbering, so the default of 1 means One.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("1"), _
         DefaultValue(1)> _
        <Description("Stop bits: 0-None, 1-One, 2-Two, 3-OnePointFive")> _
        Public Property StopBits() As Integer
            Get
                Return CType(Me("StopBits"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("StopBits") = value
            End Set
        End Property

        ''' <summary>
        ''' Codes match System.IO.Ports.Handshake numbering, so the default of 2 means
        ''' RequestToSend.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("2"), _
         DefaultValue(2)> _
        <Description("Handshake: 0-None, 1-XOnXOff, 2-RequestToSend, 3-RequestToSendXOnXOff")> _
        Public Property Handshake() As Integer
            Get
                Return CType(Me("Handshake"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Handshake") = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as TRUE, and the store parses it as a Boolean when no saved value exists.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("TRUE"), _
         DefaultValue(True)> _
        <Description("Enables the Data Terminal Ready (DTR) signal during serial communication")> _
        Public Property DtrEnable() As Boolean
            Get
                Return CType(Me("DtrEnable"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DtrEnable") = value
            End Set
        End Property

        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("TRUE"), _
         DefaultValue(True)> _
        <Description("Indicates whether the Request to Send (RTS) signal is enabled during serial communication")> _
        Public Property RtsEnable() As Boolean
            Get
                Return CType(Me("RtsEnable"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RtsEnable") = value
            End Set
        End Property

        ''' <summary>
        ''' The number is stored as given, with no check for zero or negative values.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("2000"), _
         DefaultValue(2000)> _
        <Description("READ_TIMEOUT")> _
        Public Property ReadTimeout() As Integer
            Get
                Return CType(Me("ReadTimeout"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ReadTimeout") = value
            End Set
        End Property

        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("2000"), _
         DefaultValue(2000)> _
        <Description("WRITE_TIMEOUT")> _
        Public Property WriteTimeout() As Integer
            Get
                Return CType(Me("WriteTimeout"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("WriteTimeout") = value
            End Set
        End Property

        ''' <summary>
        ''' Like the timeouts, any integer is accepted and stored unchanged.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("2048"), _
         DefaultValue(2048)> _
        <Description("READ_BUFFER_SIZE")> _
        Public Property ReadBufferSize() As Integer
            Get
                Return CType(Me("ReadBufferSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ReadBufferSize") = value
            End Set
        End Property

        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("1024"), _
         DefaultValue(1024)> _
        <Description("WRITE_BUFFER_SIZE")> _
        Public Property WriteBufferSize() As Integer
            Get
                Return CType(Me("WriteBufferSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("WriteBufferSize") = value
            End Set
        End Property

        ''' <summary>
        ''' With the defaults this gives "COM1,115200". Integer concatenation with &amp; uses its
        ''' plain decimal text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return PortName & "," & Baudrate
        End Function
    End Class

    ''' <summary>
    ''' Inherits every line parameter. Because the store groups settings by class, values saved
    ''' through this class are kept apart from those saved through Rs232Settings.Default.
    ''' </summary>
    Public Class PmacRs232Settings
        Inherits Rs232Settings

        ''' <summary>
        ''' A separate shared field with the same name, so this class gets its own synchronized
        ''' instance instead of reusing the base one.
        ''' </summary>
        Private Shared defaultInstance As PmacRs232Settings = _
            CType(System.Configuration.ApplicationSettingsBase.Synchronized( _
                    New PmacRs232Settings()), PmacRs232Settings)

        ''' <summary>
        ''' Shadows, not Overrides, because shared members cannot be overridden. Code that calls
        ''' Default through the Rs232Settings type still gets the base instance.
        ''' </summary>
        Public Shared Shadows ReadOnly Property [Default]() As PmacRs232Settings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The default string "P2" is turned into the enum by member name, so renaming a Protocols
        ''' member makes saved or default values no longer parse.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("P2"), _
         DefaultValue(Protocols.P2)> _
        <Description("PROTOCOL")> _
        Public Property Protocol() As Protocols
            Get
                Return CType(Me("Protocol"), Protocols)
            End Get
            Set(ByVal value As Protocols)
                Me("Protocol") = value
            End Set
        End Property

        ''' <summary>
        ''' Also stored and parsed by member name, with SPM0 (value 0) as the default.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("SPM0"), _
         DefaultValue(SerialPortModes.SPM0)> _
        <Description("SERIAL_PORT_MODE")> _
        Public Property SerialPortMode() As SerialPortModes
            Get
                Return CType(Me("SerialPortMode"), SerialPortModes)
            End Get
            Set(ByVal value As SerialPortModes)
                Me("SerialPortMode") = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean flag with TRUE as the default when no value is saved.
        ''' </summary>
        <Browsable(False)> _
        <DebuggerNonUserCode()> _
        <Configuration.UserScopedSettingAttribute(), _
         Configuration.DefaultSettingValueAttribute("TRUE"), _
         DefaultValue(True)> _
        <Description("AUTOSEARCH")> _
        Public Property AutoSearch() As Boolean
            Get
                Return CType(Me("AutoSearch"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoSearch") = value
            End Set
        End Property

        ''' <summary>
        ''' Same port,baud text as the base class, so protocol and mode do not appear in it.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return PortName & "," & Baudrate
        End Function

    End Class


    ''' <summary>
    ''' Every member has an explicit value, so the numbers stay the same even if members are
    ''' reordered or inserted.
    ''' </summary>
    Public Enum Controller_Types
        WPC2000 = 0
        WPC2010 = 1
        WPC2020 = 2
        WPC2030 = 3
        WPC2040 = 4
        CONDOR = 5
    End Enum

    ''' <summary>
    ''' Explicit 0 and 1 keep the numeric codes fixed no matter how the members are ordered.
    ''' </summary>
    Public Enum Controller_Opt
        BASIC = 0
        PRO = 1
    End Enum

End Namespace
