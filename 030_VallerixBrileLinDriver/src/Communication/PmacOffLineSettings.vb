Imports System.ComponentModel
Imports System.Configuration
Imports Vallerix.Collections

Namespace Communication

''' <summary>
''' Keeps the offline controller settings as user-scoped values: the selected controller type and
''' option, a commands table, an abbreviation table and a variables table for each of WPC2030 and
''' WPC2040, variable tables named PRO, BASIC and CONDOR, and a table from integers to display
''' names. Each property reads and writes through the settings-base indexer under its own name. Each
''' dictionary starts from its XML default text when no saved user value exists. ToString looks up
''' the numeric value of Controller_Type in Type_Names. All callers share one synchronized instance
''' through Default, so a value changed by one caller is seen by every other.
''' </summary>
Public Class PmacOffLineSettings
    Inherits OffLineSettings

    ''' <summary>
    ''' Wrapped by SettingsBase.Synchronized so that the one shared instance can be read and written
    ''' from several threads. The cast back is needed because Synchronized is declared to return
    ''' SettingsBase. This field is assigned only here, when the type is first used. Stored values
    ''' are loaded on the first property access, not at this point.
    ''' </summary>
    Private Shared defaultInstance As PmacOffLineSettings = CType(SettingsBase.Synchronized(New PmacOffLineSettings()), PmacOffLineSettings)

    ''' <summary>
    ''' Only the DefaultSettingValue string feeds the settings system, and it is converted to
    ''' Controller_Types by member name. Renaming WPC2040 in the enum without changing this string
    ''' therefore breaks the default. DefaultValue is read only by designers and property grids, so
    ''' keep both attributes naming the same member. Browsable(False) hides the setting from
    ''' property grids.
    ''' </summary>
    <UserScopedSettingAttribute(),
   DefaultSettingValueAttribute("WPC2040"),
   DefaultValueAttribute(Controller_Types.WPC2040),
   DescriptionAttribute("OffLine Controller Types"),
   Browsable(False),
   DebuggerNonUserCode()>
    Public Property Controller_Type() As Controller_Types
        Get
            ' The key must equal the property name exactly, because the settings base registers
            ' each setting under the name of the property that declares it. A mismatch raises
            ' SettingsPropertyNotFoundException at run time rather than a compile error.
            Return CType(Me("Controller_Type"), Controller_Types)
        End Get
        Set(ByVal value As Controller_Types)
            ' Assigning through the indexer raises SettingChanging, which a handler may cancel,
            ' and then PropertyChanged. The new value lives only in memory until Save is called.
            ' Because the setting is user-scoped, Save writes it to the current user's settings,
            ' not to the application configuration.
            Me("Controller_Type") = value
        End Set
    End Property

    ''' <summary>
    ''' This property has the same name as its enum type. In the CType below and in
    ''' DefaultValue(Controller_Opt.BASIC), the name resolves to the type, so renaming only one of
    ''' the two changes what those places refer to. As with Controller_Type, the default string
    ''' "BASIC" must match an enum member name.
    ''' </summary>
    <UserScopedSettingAttribute(),
    DefaultSettingValueAttribute("BASIC"),
    DefaultValueAttribute(Controller_Opt.BASIC),
    DescriptionAttribute("OffLine Controller Option"),
    Browsable(False),
    DebuggerNonUserCode()>
    Public Property Controller_Opt() As Controller_Opt
        Get
            ' The key rule for Controller_Type applies here too: the string must equal the
            ' property name.
            Return CType(Me("Controller_Opt"), Controller_Opt)
        End Get
        Set(ByVal value As Controller_Opt)
            ' Like Controller_Type, this setter does no range check, so any number cast to
            ' Controller_Opt is stored and later returned unchanged by the getter; only the
            ' default comes from the "BASIC" string. Nothing in this class chooses among
            ' PRO_Variables, BASIC_Variables and CONDOR_Variables when this value changes. A new
            ' option therefore leaves those three tables, and any values saved for them, exactly
            ' as they were. Code that keeps an option and its variable table in step must update
            ' both.
            Me("Controller_Opt") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is XML text that is deserialized into ObservableDictionary when no stored user
    ''' value exists. Its layout is a dictionary element of item elements, each with key and value
    ''' wrappers around a typed element: string here, int in Type_Names. The runs of spaces between
    ''' elements are only whitespace between tags. Spaces inside a string element belong to the
    ''' value, though, so "1.17A  " keeps its two trailing spaces, and trimming them changes what
    ''' VERSION holds. Values take only these forms: empty, "0", "ARG:", "ARG:0", or literal text
    ''' for VERSION and TYPE. The colon in keys such as WY: and RY: is part of the key, so a lookup
    ''' without it finds nothing. Each key appears once in the table. The key set matches
    ''' WPC2040_Commands, except that WPC2040 adds CPU.
    ''' </summary>
    <UserScopedSettingAttribute(),
    Browsable(False),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>VERSION</string>                            </key>                            <value>                                <string>1.17A  </string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TYPE</string>                            </key>                            <value>                                <string>PMAC1, ISA/VME, FLASH, PID, LHB, CLK X2</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$$$</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$$$***</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$*</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>?</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>??</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>???</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>SAVE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>OPEN</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLOSE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLEAR</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEFINE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UNDEFINE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ALL</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>GATHER</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENDGATHER</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>END</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENABLE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DISABLE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DELETE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TRACE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>LOOKAHEAD</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PLC</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PLCC</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PROGRAM</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UBUFFER</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WY:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHY:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WX:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHX:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WL:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHL:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RY:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHY:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RX:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHX:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RL:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHL:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"), Description("Commands for WPC2030"),
    DebuggerNonUserCode()>
    Public Property WPC2030_Commands() As ObservableDictionary(Of String, String)
        Get
            ' DirectCast needs the stored object to be exactly this dictionary type. It passes
            ' Nothing through unchanged, so a missing value reaches callers as Nothing, not as an
            ' empty table. Every read returns the same cached object, so in-place edits by one
            ' caller are seen by all users of the shared instance.
            Return DirectCast(Me("WPC2030_Commands"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' Replacing the whole dictionary goes through the indexer and raises PropertyChanged.
            ' Adding or removing entries in the returned dictionary bypasses this setter, so the
            ' settings base raises no change event for such edits.
            Me("WPC2030_Commands") = value
        End Set
    End Property

    ''' <summary>
    ''' Maps each key to a full command name. Every value in this table is also a key of
    ''' WPC2030_Commands, so renaming or removing a command there must be mirrored here. This table
    ''' is identical to WPC2040_Command_prefixes, so a change meant for both models must be made in
    ''' both. The XML layout and rules are the same as for WPC2030_Commands.
    ''' </summary>
    <UserScopedSettingAttribute(),
    Browsable(False),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>VER</string>                            </key>                            <value>                                <string>VERSION</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TYP</string>                            </key>                            <value>                                <string>TYPE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEL</string>                            </key>                            <value>                                <string>DELETE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENA</string>                            </key>                            <value>                                <string>ENABLE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PROG</string>                            </key>                            <value>                                <string>PROGRAM</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLR</string>                            </key>                            <value>                                <string>CLEAR</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>OPN</string>                            </key>                            <value>                                <string>OPEN</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLS</string>                            </key>                            <value>                                <string>CLOSE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEF</string>                            </key>                            <value>                                <string>DEFINE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DIS</string>                            </key>                            <value>                                <string>DISABLE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UNDEF</string>                            </key>                            <value>                                <string>UNDEFINE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>GAT</string>                            </key>                            <value>                                <string>GATHER</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENDG</string>                            </key>                            <value>                                <string>ENDGATHER</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>SAV</string>                            </key>                            <value>                                <string>SAVE</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
    Description("Command prefixes for WPC2030"),
    DebuggerNonUserCode()>
    Public Property WPC2030_Command_prefixes() As ObservableDictionary(Of String, String)
        Get
            ' Same key-name and DirectCast rules as WPC2030_Commands.
            Return DirectCast(Me("WPC2030_Command_prefixes"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' The abbreviation table and WPC2030_Commands are stored as separate settings, so
            ' replacing one does not update the other. A caller that assigns a new abbreviation
            ' table must keep every value a key of the commands table. For example, mapping "DEF"
            ' to "DEFN" would send that abbreviation to a key the default commands table lacks,
            ' and the second lookup would find nothing. Assigning Nothing is stored too. The
            ' getter then hands Nothing to every reader of the shared instance until a new table
            ' is assigned.
            Me("WPC2030_Command_prefixes") = value
        End Set
    End Property

    ''' <summary>
    ''' Every value is a string, even the numeric ones, so "25.30" keeps its trailing zero and is
    ''' not rounded. Decimal values use a dot and should be parsed with the invariant culture. A
    ''' parse under a culture whose decimal separator is a comma can misread "0.0005". The keys
    ''' match WPC2040_Variables, except that WPC2040 adds I2100, I2172, I2200, I2272, I2300, I2372
    ''' and M2002. WPC2040 also gives P1022, P1023, P1020 and I10 different values; all other shared
    ''' keys hold the same values in both tables.
    ''' </summary>
    <UserScopedSettingAttribute(),
    Browsable(False),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>P1022</string>                            </key>                            <value>                                <string>25.30</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1023</string>                            </key>                            <value>                                <string>2011.122</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1020</string>                            </key>                            <value>                                <string>3</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I100</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I200</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I300</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P360</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1009</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P298</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I10</string>                            </key>                            <value>                                <string>7427413</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P290</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P292</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P293</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P361</string>                            </key>                            <value>                                <string>2000</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P641</string>                            </key>                            <value>                                <string>17999.64444</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>M949</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
       DescriptionAttribute("Variables for WPC2030"),
       DebuggerNonUserCode()>
    Public Property WPC2030_Variables() As ObservableDictionary(Of String, String)
        Get
            ' The value is the stored dictionary itself, and its entries are text, so each numeric
            ' use needs its own parse. For example, "P1022" yields "25.30"; Decimal.Parse with the
            ' invariant culture gives 25.30 and keeps a scale of two. "17999.64444" from P641
            ' parses as Double or Decimal but fails Integer.Parse. Integer-looking entries such as
            ' I10 with "7427413" fit a 32-bit Integer. A key that only WPC2040_Variables holds,
            ' such as I2100, has no entry here, so code that reads either model's table should
            ' test for the key first.
            Return DirectCast(Me("WPC2030_Variables"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' A saved user value replaces the default XML as a whole, and the two are not merged.
            ' If a key is later added to the default text, a user who already has a saved table
            ' will not see that key, because the stored dictionary is read instead of the default.
            ' Assigning a table here and then saving makes that table, with exactly the keys it
            ' holds, the one read on the next load. Editing the returned dictionary in place
            ' changes the same object, so assigning it back is what raises PropertyChanged for
            ' listeners.
            Me("WPC2030_Variables") = value
        End Set
    End Property

    ''' <summary>
    ''' Same XML layout and keys as WPC2030_Commands plus CPU. The VERSION value "1.945  " also
    ''' keeps its trailing spaces as part of the value.
    ''' </summary>
    <UserScopedSettingAttribute(),
    Browsable(False),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>VERSION</string>                            </key>                            <value>                                <string>1.945  </string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TYPE</string>                            </key>                            <value>                                <string>TURBO2, X8</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CPU</string>                            </key>                            <value>                                <string>DSP56311</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$$$</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$$$***</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>$*</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>?</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>??</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>???</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>SAVE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>OPEN</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLOSE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLEAR</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEFINE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UNDEFINE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ALL</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>GATHER</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENDGATHER</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>END</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENABLE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DISABLE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DELETE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TRACE</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>LOOKAHEAD</string>                            </key>                            <value>                                <string></string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PLC</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PLCC</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PROGRAM</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UBUFFER</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WY:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHY:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WX:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHX:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WL:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>WHL:</string>                            </key>                            <value>                                <string>ARG:</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RY:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHY:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RX:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHX:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RL:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>RHL:</string>                            </key>                            <value>                                <string>ARG:0</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
    DescriptionAttribute("Commands for WPC2040"),
    DebuggerNonUserCode()>
    Public Property WPC2040_Commands() As ObservableDictionary(Of String, String)
        Get
            ' Same DirectCast rule as WPC2030_Commands: a missing value comes back as Nothing.
            Return DirectCast(Me("WPC2040_Commands"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' The CPU entry, holding "DSP56311", exists only in this table; WPC2030_Commands has
            ' no such key. Code that picks a commands table by controller type must not read CPU
            ' unchecked for WPC2030. VERSION and TYPE hold different text in the two tables, while
            ' every other shared key holds the same value in both: empty for the plain commands,
            ' "0" for the question-mark keys, "ARG:" for the W keys and PLC-style keys, and
            ' "ARG:0" for the R keys. As with the WPC2030 table, replacing this dictionary leaves
            ' WPC2040_Command_prefixes as it was, and the values there must still name keys here.
            Me("WPC2040_Commands") = value
        End Set
    End Property
   
    ''' <summary>
    ''' Identical to WPC2030_Command_prefixes. Every value must stay a key of WPC2040_Commands, so a
    ''' renamed command must be changed in both tables.
    ''' </summary>
    <UserScopedSettingAttribute(),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>VER</string>                            </key>                            <value>                                <string>VERSION</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>TYP</string>                            </key>                            <value>                                <string>TYPE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEL</string>                            </key>                            <value>                                <string>DELETE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENA</string>                            </key>                            <value>                                <string>ENABLE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>PROG</string>                            </key>                            <value>                                <string>PROGRAM</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLR</string>                            </key>                            <value>                                <string>CLEAR</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>OPN</string>                            </key>                            <value>                                <string>OPEN</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>CLS</string>                            </key>                            <value>                                <string>CLOSE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DEF</string>                            </key>                            <value>                                <string>DEFINE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>DIS</string>                            </key>                            <value>                                <string>DISABLE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>UNDEF</string>                            </key>                            <value>                                <string>UNDEFINE</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>GAT</string>                            </key>                            <value>                                <string>GATHER</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>ENDG</string>                            </key>                            <value>                                <string>ENDGATHER</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>SAV</string>                            </key>                            <value>                                <string>SAVE</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
    Browsable(False),
    DescriptionAttribute("Command prefixes for WPC2040"),
    DebuggerNonUserCode()>
    Public Property WPC2040_Command_prefixes() As ObservableDictionary(Of String, String)
        Get
            ' Getting from an abbreviation to a command entry takes two lookups, because no
            ' abbreviation key here is itself a key of WPC2040_Commands. For example, "ENDG"
            ' yields "ENDGATHER", and "ENDGATHER" in WPC2040_Commands yields an empty string,
            ' while looking up "ENDG" directly in the commands table finds nothing. Lookup matches
            ' whole keys, so "END" is not found here even though "ENDG" begins with it, and "END"
            ' is a command key with no abbreviation. The default table holds fourteen entries, one
            ' for each abbreviated command.
            Return DirectCast(Me("WPC2040_Command_prefixes"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' Assigning a table here does not check it against WPC2040_Commands, so a value that
            ' names no command key is stored without complaint. The settings base raises
            ' PropertyChanged on each assignment through the indexer. Assigning the same
            ' dictionary object back after editing it in place is therefore a way to tell
            ' listeners about that edit. Assigning Nothing stores Nothing, and every later read
            ' through the shared instance returns Nothing until another table is assigned.
            Me("WPC2040_Command_prefixes") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same string and invariant-culture parsing rules as WPC2030_Variables. The keys and values
    ''' that differ between the two models are listed there.
    ''' </summary>
    <UserScopedSettingAttribute(),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>P1022</string>                            </key>                            <value>                                <string>31.45</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1023</string>                            </key>                            <value>                                <string>2016.0906</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1020</string>                            </key>                            <value>                                <string>4</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I100</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2100</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I200</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2172</string>                            </key>                            <value>                                <string>1536</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2200</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2272</string>                            </key>                            <value>                                <string>1536</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2372</string>                            </key>                            <value>                                <string>1536</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I300</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I2300</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P360</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1009</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P298</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I10</string>                            </key>                            <value>                                <string>698880</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P290</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P292</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P293</string>                            </key>                            <value>                                <string>0.0005</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P361</string>                            </key>                            <value>                                <string>2000</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P641</string>                            </key>                            <value>                                <string>17999.64444</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>M949</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>M2002</string>                            </key>                            <value>                                <string>5120</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
     DescriptionAttribute("Variables for WPC2040"),
     Browsable(False),
     DebuggerNonUserCode()>
    Public Property WPC2040_Variables() As ObservableDictionary(Of String, String)
        Get
            ' The WPC2040 defaults differ from WPC2030 in both values and extent. For example,
            ' "P1022" reads "31.45" here and "25.30" there, and "I10" reads "698880" here and
            ' "7427413" there. Keys that exist only here, such as I2172, I2272 and I2372, each
            ' holding "1536", and M2002, holding "5120", have no entry in the WPC2030 table.
            ' Entries are found by key, so a lookup does not depend on the order of items in the
            ' default XML, where I2100 sits after I100.
            Return DirectCast(Me("WPC2040_Variables"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' Replacing this table changes the object the shared instance returns, but a caller
            ' that still holds the old dictionary keeps reading the old entries. A replacement
            ' with fewer keys, for example one without M2002, is stored as given. Once saved, it
            ' is what later reads return in place of the twenty-three default entries, and lookups
            ' of the dropped keys find nothing.
            Me("WPC2040_Variables") = value
        End Set
    End Property


    ''' <summary>
    ''' PRO_Variables and BASIC_Variables list the same nine keys. They differ only in M1044 (0 for
    ''' PRO, 1 for BASIC) and P1201 (1 for PRO, 0 for BASIC). CONDOR_Variables lists seven of these
    ''' keys and lacks M1044 and P1201, so code reading the CONDOR table must not expect those two
    ''' keys.
    ''' </summary>
    <UserScopedSettingAttribute(),
    Browsable(False),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>M1044</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1201</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1770</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4100</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4200</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4101</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4201</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1100</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1200</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
     DescriptionAttribute("Variables for PRO"),
     DebuggerNonUserCode()>
    Public Property PRO_Variables() As ObservableDictionary(Of String, String)
        Get
            ' The getter returns the shared dictionary, so a caller that changes an entry, say
            ' M1044 from "0" to "1", changes what every other reader of PRO_Variables sees at
            ' once. In the PRO defaults every value is "0" except P1201, which is "1".
            ' CONDOR_Variables lacks M1044 and P1201. Code that reads these two keys from any of
            ' the three option tables should therefore test ContainsKey first, as ToString does
            ' for Type_Names.
            Return DirectCast(Me("PRO_Variables"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' Assigning here does not change BASIC_Variables or CONDOR_Variables, because each
            ' option table is a separate setting with its own stored value. The setter accepts a
            ' dictionary with any keys. A table that drops P1201 is stored as given, and later
            ' reads then find no P1201 entry. PropertyChanged names PRO_Variables alone, so a
            ' listener can tell which option table was replaced.
            Me("PRO_Variables") = value
        End Set
    End Property

    ''' <summary>
    ''' Same key set as PRO_Variables; the values differ only in M1044 and P1201. All values are
    ''' strings, as in the other variable tables.
    ''' </summary>
    <UserScopedSettingAttribute(),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>M1044</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1201</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P1770</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4100</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4200</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4101</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4201</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1100</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1200</string>                            </key>                            <value>                                <string>0</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
     Browsable(False),
     DescriptionAttribute("Variables for BASIC"),
     DebuggerNonUserCode()>
    Public Property BASIC_Variables() As ObservableDictionary(Of String, String)
        Get
            ' In the BASIC defaults every value is "0" except M1044, which is "1", the reverse of
            ' PRO for those two keys. Reading M1044 here yields "1" and P1201 yields "0", while
            ' the other seven keys read "0" exactly as in PRO_Variables. These values are strings,
            ' so comparing them with "0" or "1" is a text comparison: a stored "01" or " 1" would
            ' not equal "1", although it would parse to the same number.
            Return DirectCast(Me("BASIC_Variables"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' Like the other option tables, this is a separate setting. A new dictionary assigned
            ' here replaces only BASIC's value, and the PropertyChanged event names
            ' BASIC_Variables alone, so a listener can tell from the property name which table
            ' changed. A SettingChanging handler that cancels the assignment leaves the previous
            ' BASIC table in place, and the getter keeps returning that object.
            Me("BASIC_Variables") = value
        End Set
    End Property
    
   ''' <summary>
   ''' Holds the seven keys shared with PRO and BASIC, without M1044 and P1201. PRO and BASIC hold 0
   ''' for all seven; here every one of them is non-zero.
   ''' </summary>
   <UserScopedSettingAttribute(),
    Browsable(False),
   DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <string>P1770</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4100</string>                            </key>                            <value>                                <string>2</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4200</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4101</string>                            </key>                            <value>                                <string>6400</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>P4201</string>                            </key>                            <value>                                <string>16000</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1100</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <string>I1200</string>                            </key>                            <value>                                <string>1</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
     DescriptionAttribute("Variables for CONDOR"),
     DebuggerNonUserCode()>
    Public Property CONDOR_Variables() As ObservableDictionary(Of String, String)
        Get
            ' All seven CONDOR defaults are non-zero: "1" for P1770, P4200, I1100 and I1200, "2"
            ' for P4100, "6400" for P4101 and "16000" for P4201. A read of M1044 or P1201 here
            ' finds no entry. CONDOR is also the name for key 5 in Type_Names, but nothing in this
            ' class selects this table from Controller_Type or Controller_Opt.
            Return DirectCast(Me("CONDOR_Variables"), ObservableDictionary(Of String, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of String, String))
            ' A dictionary assigned here is kept as the CONDOR table even if it adds M1044 or
            ' P1201, because no check compares its keys with PRO_Variables or BASIC_Variables. The
            ' assignment goes through the indexer, so a SettingChanging handler that cancels it
            ' leaves the previous CONDOR table in place, and listeners get no PropertyChanged for
            ' the cancelled write.
            Me("CONDOR_Variables") = value
        End Set
    End Property

    ''' <summary>
    ''' Keys here are int elements, matching the Integer key type of this property, not strings.
    ''' ToString looks a name up by the numeric value of Controller_Type, so these integers must
    ''' equal the values of the Controller_Types members. Renumbering or reordering that enum
    ''' changes which name is shown, and nothing reports an error. The table covers 0 to 5 only.
    ''' </summary>
    <UserScopedSettingAttribute(),
    DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>                    <dictionary>" & _
                                 "                        <item>                            <key>                                <int>0</int>                            </key>                            <value>                                <string>WPC2000</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <int>1</int>                            </key>                            <value>                                <string>WPC2010</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <int>2</int>                            </key>                            <value>                                <string>WPC2020</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <int>3</int>                            </key>                            <value>                                <string>WPC2030</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <int>4</int>                            </key>                            <value>                                <string>WPC2040</string>                            </value>                        </item>" & _
                                 "                        <item>                            <key>                                <int>5</int>                            </key>                            <value>                                <string>CONDOR</string>                            </value>                        </item>" & _
                                 "                    </dictionary>"),
    Browsable(False),
    DescriptionAttribute("Controller Type Names"),
    DebuggerNonUserCode()>
    Public Property Type_Names As ObservableDictionary(Of Integer, String)
        Get
            ' DirectCast requires exactly ObservableDictionary(Of Integer, String); it passes
            ' Nothing through unchanged, so ToString depends on this value being loaded.
            Return DirectCast(Me("Type_Names"), ObservableDictionary(Of Integer, String))
        End Get
        Set(ByVal value As ObservableDictionary(Of Integer, String))
            ' Whatever dictionary is assigned here drives ToString directly. For example, a table
            ' that maps 4 to "X" makes ToString return "X" whenever Controller_Type has the
            ' numeric value 4, and a table without key 5 makes it return "Unknown" for that value.
            ' Adding an entry for 6 extends the names with no other change, because ToString only
            ' checks ContainsKey before reading. The table is keyed by Integer, so a replacement
            ' must use that key type for the getter's DirectCast to succeed.
            Me("Type_Names") = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the display name of the selected controller model, or "Unknown" when Type_Names has
    ''' no entry for its numeric value. With the shown table, a Controller_Type whose value is 4
    ''' gives "WPC2040", and a value of 6 gives "Unknown". Type_Names must not be Nothing here,
    ''' because ContainsKey is called on it directly.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The enum value converts to the Integer key, so the lookup matches by number, never by
        ' member name.
        If Type_Names.ContainsKey(Controller_Type) Then
            ' Controller_Type and Type_Names are each read a second time here, after the
            ' ContainsKey check, through the same indexer. With the default table, a
            ' Controller_Type whose numeric value is 3 passes the check and returns "WPC2030". The
            ' string comes back exactly as stored, so a saved table with different spelling or
            ' spacing is returned unchanged, with no trimming or case change.
            Return Type_Names(Controller_Type)
        Else
            ' Reached for any Controller_Type value with no key in Type_Names: values outside 0 to
            ' 5 with the default table, or keys missing from a saved table. "Unknown" is fixed
            ' text and is not taken from Type_Names, so no table entry can change it. A table
            ' value could also be "Unknown", so comparing the result with this string does not by
            ' itself show that the lookup failed.
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Shadows hides any member named Default declared in OffLineSettings. Shared members bind to
    ''' the type written at the call site, so code written as OffLineSettings.Default does not reach
    ''' this property or this instance. Callers must name PmacOffLineSettings to get the Pmac
    ''' settings.
    ''' </summary>
    Public Shared Shadows ReadOnly Property [Default] As PmacOffLineSettings
        Get
            ' Always the same shared, synchronized instance, so every caller sees and changes one
            ' set of values.
            Return defaultInstance
        End Get
    End Property
End Class
End Namespace
