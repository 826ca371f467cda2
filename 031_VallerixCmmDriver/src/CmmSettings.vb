' Holds the driver's per-user settings: two error-name tables, ErrorNamesWpc2040 and
' ErrorNamesWpc2030, plus an enum of control-loop kinds. Each table is a StringCollection in which
' an entry's position is the error number it names. One shared, synchronized ServiceSettings
' instance is created when the class is first used and is reached through Default. Each table
' property reads its value through the settings base indexer, so the defaults embedded as XML
' apply until a value stored for the user exists. The enum's named members are single bits, so
' they can be combined.
Imports Vallerix.BrileLin
Imports Microsoft.Win32
Imports System.Text
Imports Vallerix.Geometry
Imports System.Configuration
Imports System.Collections.Specialized

Namespace Vallerix.Cmm.Driver
    Friend NotInheritable Class ServiceSettings
        Inherits ApplicationSettingsBase

        ''' <summary>
        ''' The shared initializer builds this instance once and passes it through
        ''' SettingsBase.Synchronized, so access to its property values from several threads is
        ''' serialized. Every caller that goes through Default shares this object, so a change made
        ''' to a table by one caller is seen by all, and calling Save on it persists the values for
        ''' the current user.
        ''' </summary>
        Private Shared defaultInstance As ServiceSettings = CType(SettingsBase.Synchronized(New ServiceSettings()), ServiceSettings)

        Public Shared ReadOnly Property [Default]() As ServiceSettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The default is an XmlSerializer ArrayOfString, and the XML comment before each string
        ''' records its index, so list position equals error code: code 7 gives "Following Error".
        ''' The list has 109 entries, indices 0 to 108, and a larger code makes the StringCollection
        ''' indexer throw ArgumentOutOfRangeException. Because the setting is user-scoped, a list
        ''' saved for a user replaces this default on later loads.
        ''' </summary>
        <UserScopedSetting(),
         DefaultSettingValue("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><!--0--><string>No Error</string><!--1--><string>Operator Stop</string><!--2--><string>Probe Collision</string><!--3--><string>No Probe Hit</string><!--4--><string>Emergency Stop Terminal</string><!--5--><string>Emergency Limit Switch</string><!--6--><string>Timeout M949 command</string><!--7--><string>Following Error</string><!--8--><string>Hardware Limit Switch</string><!--9--><string>Software Limit</string><!--10--><string>Probe open</string><!--11--><string>Probe open</string><!--12--><string>EXE Fail</string><!--13--><string>Power Fail 24V</string><!--14--><string>Servo Fault</string><!--15--><string>PICS Error</string><!--16--><string>Air Supply</string><!--17--><string>Z-axis moved too far</string><!--18--><string>PHS not Homed</string><!--19--><string>PHS Overtorque</string><!--20--><string>PHS Target</string><!--21--><string>Probe too far Deflected</string><!--22--><string>PHS Software Limit</string><!--23--><string>PHS Home/CNC timeout</string><!--24--><string>Probe Point Detection</string><!--25--><string>Scan Touch Loss</string><!--26--><string>Probe Initialization</string><!--27--><string>Probe Offset Detection</string><!--28--><string>Target point</string><!--29--><string>Joystick mode open loop</string><!--30--><string>PMAC Runtime</string><!--31--><string>PMAC Real Time Re-entry</string><!--32--><string>Controller Initialization</string><!--33--><string>Illegal Parameterization/Command</string><!--34--><string>Illegal Parameterization/Command</string><!--35--><string>Multiwire 12V or 5V</string><!--36--><string>Macro communication</string><!--37--><string>DAQ status</string><!--38--><string>ADC Joystick offset tolerance</string><!--39--><string></string><!--40--><string>Probe change</string><!--41--><string></string><!--42--><string></string><!--43--><string></string><!--44--><string></string><!--45--><string>Joystick no offset</string><!--46--><string>Joystick full deflected</string><!--47--><string>No CNC controller</string><!--48--><string>No CNC change possible</string><!--49--><string>No CNC change in progs possible</string><!--50--><string>Mode change</string><!--51--><string>AC2/AC3 Busy Bit</string><!--52--><string>SP80/UI80</string><!--53--><string>Multiwire overrange</string><!--54--><string>PHS Initialization timeout</string><!--55--><string>PHS communication timeout</string><!--56--><string>Joystick mode internal</string><!--57--><string>Twin drive max difference</string><!--58--><string></string><!--59--><string></string><!--60--><string></string><!--61--><string></string><!--62--><string>Timeout move into position / Amplifier fault</string><!--63--><string>SPI-Counter Optboard</string><!--64--><string>Servo BASIC overtemperature</string><!--65--><string>Over-/Under voltage 5.2V supply</string><!--66--><string>+/-15VA</string><!--67--><string>Over-/Under voltage DC-BUS Servo Drives</string><!--68--><string>External Emergency stop</string><!--69--><string>Emergency Power Sens detect no voltage at EMERG+</string><!--70--><string>Emergency stop Relais</string><!--71--><string>Servo PRO overtemperature</string><!--72--><string>Temperature Sensor BASIC</string><!--73--><string>Temperature Sensor PRO</string><!--74--><string></string><!--75--><string></string><!--76--><string></string><!--77--><string></string><!--78--><string></string><!--79--><string></string><!--80--><string>Tacho overvoltage</string><!--81--><string></string><!--82--><string></string><!--83--><string></string><!--84--><string></string><!--85--><string></string><!--86--><string></string><!--87--><string></string><!--88--><string></string><!--89--><string></string><!--90--><string></string><!--91--><string></string><!--92--><string></string><!--93--><string></string><!--94--><string></string><!--95--><string></string><!--96--><string></string><!--97--><string></string><!--98--><string></string><!--99--><string></string><!--100--><string>Hardware</string><!--101--><string>PHS Following error</string><!--102--><string>PHS 24V Fail / ArmFail</string><!--103--><string>Wrong Parameter Move Buffer</string><!--104--><string>Missing Sync</string><!--105--><string>Wrong Parameter Polygon Scan</string><!--106--><string>Checksum Error: General, Firmware, DPRAM, EAROM</string><!--107--><string>NIOS Error, running counter stopped</string><!--108--><string>Zero deflection point at target Back move position not found</string></ArrayOfString>"),
         DebuggerNonUserCode()>
        Public ReadOnly Property ErrorNamesWpc2040() As StringCollection
            Get
                ' The key string must equal the property name, because the base indexer finds the
                ' setting by that name; a mismatch throws SettingsPropertyNotFoundException. The
                ' first read loads and deserializes the value, and later reads return the same
                ' cached collection, so edits to it are seen by other callers until the settings
                ' are reloaded.
                Return CType(Me("ErrorNamesWpc2040"), StringCollection)
            End Get
        End Property

        ''' <summary>
        ''' This default has the same layout as the other table but holds 63 entries, indices 0 to
        ''' 62, and several indices carry different text: code 6 reads "Internal Error" here, not
        ''' "Timeout M949 command". A code therefore has to be looked up in the table that matches
        ''' its source.
        ''' </summary>
        <DefaultSettingValue("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><!--0--><string>No Error</string><!--1--><string>Operator Stop</string><!--2--><string>Probe Collision</string><!--3--><string>No Probe Hit</string><!--4--><string>Emergency Stop</string><!--5--><string>Emergency Limit Switch</string><!--6--><string>Internal Error</string><!--7--><string>Following Error</string><!--8--><string>Hardware Limit Switch</string><!--9--><string>Software Limit</string><!--10--><string>Probe open</string><!--11--><string>Probe open (Metromec)</string><!--12--><string>EXE Fail</string><!--13--><string>Power Fail 24V</string><!--14--><string>Servo Fault</string><!--15--><string>PICS Error</string><!--16--><string>Air Supply</string><!--17--><string>Z-axis moved too far</string><!--18--><string>PHS not Homed</string><!--19--><string>PHS Error</string><!--20--><string>PHS Target</string><!--21--><string>Probe too far Deflected</string><!--22--><string>PHS Software Limit</string><!--23--><string></string><!--24--><string>Measure Point Detection</string><!--25--><string>Scan Touch Loss</string><!--26--><string>Measure Sensor Initialization</string><!--27--><string>Measure Sensor Offset Detection</string><!--28--><string></string><!--29--><string></string><!--30--><string>PMAC Runtime</string><!--31--><string>PMAC Real Time Re-entry</string><!--32--><string>Initialization</string><!--33--><string>Illegal Parameterization/Command</string><!--34--><string></string><!--35--><string>AC2/SP600 Probe</string><!--36--><string>Macro communication</string><!--37--><string>DAQ status</string><!--38--><string></string><!--39--><string></string><!--40--><string>Probe change</string><!--41--><string></string><!--42--><string></string><!--43--><string></string><!--44--><string></string><!--45--><string>Joystick</string><!--46--><string>No CNC controller</string><!--47--><string>CNC change</string><!--48--><string></string><!--49--><string>Joystick change</string><!--50--><string></string><!--51--><string>ACx, Card Busy Bit</string><!--52--><string>SP80/U180</string><!--53--><string></string><!--54--><string></string><!--55--><string>PHS/PMAC time out</string><!--56--><string>Joystick mode internal</string><!--57--><string>Two-side drive</string><!--58--><string></string><!--59--><string></string><!--60--><string></string><!--61--><string></string><!--62--><string>Time out</string></ArrayOfString>"),
         DebuggerNonUserCode(),
         UserScopedSetting()>
        Public ReadOnly Property ErrorNamesWpc2030() As StringCollection
            Get
                ' The lookup works the same way as in ErrorNamesWpc2040 and has the same
                ' name-match rule; an index above 62 throws.
                Return CType(Me("ErrorNamesWpc2030"), StringCollection)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each named mode is a distinct power of two, so values can be combined with Or and tested
    ''' with And. For example, PositionLoop Or CurrentLoop gives 5, and 5 And VelocityLoop gives 0.
    ''' </summary>
    Public Enum CmcAxisType As Integer
        ''' <summary>
        ''' Zero has no bits set, so it means that no loop kind applies. Testing it with And always
        ''' yields zero, so it has to be compared with equality.
        ''' </summary>
        Unknown = 0
        PositionLoop = 1 << 0 ' 1
        VelocityLoop = 1 << 1 ' 2
        CurrentLoop = 1 << 2 ' 4
    End Enum
End Namespace

Namespace My
    Partial Friend NotInheritable Class MySettings
    End Class
End Namespace
