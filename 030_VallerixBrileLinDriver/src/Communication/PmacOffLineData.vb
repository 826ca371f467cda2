' Holds fixed lookup tables of command replies, command abbreviations, variable values and type
' names, each as an ObservableDictionary built from an XML literal embedded in a private field.
' The constructor runs every literal through an XmlSerializer and stores the resulting dictionary.
' Ten public properties then hand those dictionaries out by reference or replace them. WPC2030 and
' WPC2040 each get a command table, an abbreviation table whose values name command keys, and a
' variable table; PRO, BASIC and CONDOR get variable tables only, and Type_Names maps integers to
' names. A literal that fails to parse leaves its property Nothing.
Imports Vallerix.Collections
Imports System
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Communication
''' <summary>
''' Every table and its default literal are instance fields, so each instance parses and owns its
''' own dictionaries. Two instances never share a dictionary unless a caller assigns the same object
''' to both through a setter. Only the constructor reads the default literals. Once a property has
''' been replaced or its dictionary edited, no member of this class rebuilds the shipped contents; a
''' new instance is the only way back to them.
''' </summary>
Public Class PmacOffLineData

    ''' <summary>
    ''' Source text for the WPC2030 command table: 40 items, each keyed by a command string with a
    ''' canned reply as the value. Values take four shapes: empty; "0" for the three question-mark
    ''' keys; "ARG:" for PLC, PLCC, PROGRAM, UBUFFER and the colon keys starting with W; and "ARG:0"
    ''' for the colon keys starting with R. VERSION is written with two trailing spaces inside its
    ''' string element. Each value element opens and closes within one concatenated fragment, so the
    ''' padding at the start of each fragment falls only between elements, never inside a key or
    ''' value.
    ''' </summary>
    Private _WPC2030_Commands_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>VERSION</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1.17A  </string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TYPE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>PMAC1, ISA/VME, FLASH, PID, LHB, CLK X2</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$$$</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$$$***</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$*</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>?</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>??</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>???</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>SAVE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>OPEN</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLOSE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLEAR</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEFINE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UNDEFINE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ALL</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>GATHER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENDGATHER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>END</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENABLE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DISABLE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DELETE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TRACE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>LOOKAHEAD</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PLC</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PLCC</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PROGRAM</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UBUFFER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed form of the literal above. The constructor assigns it once; afterwards only the
    ''' WPC2030_Commands setter changes it. It stays Nothing if deserializing the literal threw, so
    ''' readers of the property must check for Nothing before indexing it.
    ''' </summary>
    Private _WPC2030_Commands As ObservableDictionary(Of String, String)
    ''' <summary>
    ''' Abbreviation table for WPC2030: 14 items, each keyed by a short form such as OPN with the
    ''' full command name, here OPEN, as the value. Each of the 14 values also appears as a key in
    ''' the WPC2030 command literal, so going from abbreviation to command finds an entry for every
    ''' shipped pair. No key appears as a value, so the mapping is one step deep. END, ALL, TRACE,
    ''' LOOKAHEAD, the punctuation keys and the colon keys have no abbreviation here.
    ''' </summary>
    Private _WPC2030_Command_prefixes_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>VER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>VERSION</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TYP</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>TYPE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEL</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DELETE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENA</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ENABLE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PROG</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>PROGRAM</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLR</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>CLEAR</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>OPN</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>OPEN</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLS</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>CLOSE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEF</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DEFINE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DIS</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DISABLE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UNDEF</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>UNDEFINE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>GAT</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>GATHER</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENDG</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ENDGATHER</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>SAV</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>SAVE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Filled from the abbreviation literal in its own Try block, separate from the command
    ''' table's. One of the two can be Nothing while the other holds data, so code that uses both
    ''' must check each one.
    ''' </summary>
    Private _WPC2030_Command_prefixes As ObservableDictionary(Of String, String)
    ''' <summary>
    ''' Starting values for 16 WPC2030 variables, keyed by names such as P1022, I100 and M949. Every
    ''' value is text, so "25.30" keeps its trailing zero and nothing is converted until a consumer
    ''' parses it. Decimal values use a period as separator. Parsing them under a culture whose
    ''' separator is a comma, rather than CultureInfo.InvariantCulture, would misread values such as
    ''' 0.0005.
    ''' </summary>
    Private _WPC2030_Variables_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1022</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>25.30</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1023</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>2011.122</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1020</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>3</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I300</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P360</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1009</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P298</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I10</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>7427413</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P290</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P292</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P293</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P361</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>2000</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P641</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>17999.64444</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>M949</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Edits made through WPC2030_Variables change only this dictionary; the literal above is never
    ''' rewritten. A new instance always starts again from the 16 shipped entries.
    ''' </summary>
    Private _WPC2030_Variables As ObservableDictionary(Of String, String)

    ''' <summary>
    ''' WPC2040 command literal: the same 40 keys as the WPC2030 one plus a CPU key, 41 in all, with
    ''' the same four value shapes. Only VERSION and TYPE hold different text from WPC2030. CPU
    ''' exists here alone, so looking up CPU in the WPC2030 table finds no entry. VERSION again ends
    ''' in two spaces inside its element.
    ''' </summary>
    Private _WPC2040_Commands_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>VERSION</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1.945  </string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TYPE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>TURBO2, X8</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CPU</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DSP56311</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$$$</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$$$***</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>$*</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>?</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>??</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>???</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>SAVE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>OPEN</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLOSE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLEAR</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEFINE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UNDEFINE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ALL</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>GATHER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENDGATHER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>END</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENABLE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DISABLE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DELETE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TRACE</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>LOOKAHEAD</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string></string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PLC</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PLCC</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PROGRAM</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UBUFFER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>WHL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHY:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHX:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>RHL:</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ARG:0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Filled from the WPC2040 command literal. It is a separate object from the WPC2030 table, so
    ''' editing one leaves the other untouched, even for the 40 keys they share.
    ''' </summary>
    Private _WPC2040_Commands As ObservableDictionary(Of String, String)
    ''' <summary>
    ''' WPC2040 abbreviation literal, holding the same 14 pairs as the WPC2030 one, item for item.
    ''' Because it is a separate literal parsed into a separate dictionary, the two sets can drift
    ''' apart if only one is edited. As shipped, each value names a key present in the WPC2040
    ''' command literal.
    ''' </summary>
    Private _WPC2040_Command_prefixes_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>VER</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>VERSION</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>TYP</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>TYPE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEL</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DELETE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENA</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ENABLE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>PROG</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>PROGRAM</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLR</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>CLEAR</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>OPN</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>OPEN</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>CLS</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>CLOSE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DEF</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DEFINE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>DIS</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>DISABLE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>UNDEF</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>UNDEFINE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>GAT</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>GATHER</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>ENDG</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>ENDGATHER</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>SAV</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>SAVE</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed WPC2040 abbreviation table. It is Nothing only if its own Try block caught an
    ''' exception, however the other tables fared.
    ''' </summary>
    Private _WPC2040_Command_prefixes As ObservableDictionary(Of String, String)
    ''' <summary>
    ''' Starting values for 23 WPC2040 variables: all 16 WPC2030 keys plus I2100, I2172, I2200,
    ''' I2272, I2372, I2300 and M2002. Of the shared keys, only P1022, P1023, P1020 and I10 differ
    ''' between the two families; the rest hold identical text. For example, P641 is 17999.64444 in
    ''' both, and P290, P292 and P293 are 0.0005 in both. Like the WPC2030 literal, values are
    ''' period-separated text.
    ''' </summary>
    Private _WPC2040_Variables_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1022</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>31.45</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1023</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>2016.0906</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1020</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>4</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2172</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1536</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2272</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1536</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2372</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1536</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I300</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I2300</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P360</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1009</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P298</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I10</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>698880</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P290</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P292</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P293</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0.0005</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P361</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>2000</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P641</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>17999.64444</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>M949</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>M2002</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>5120</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed WPC2040 variable table, exposed through WPC2040_Variables. Keys found only here, such
    ''' as M2002 or I2172, are absent from WPC2030_Variables, so a lookup that serves both families
    ''' needs a missing-key check.
    ''' </summary>
    Private _WPC2040_Variables As ObservableDictionary(Of String, String)

    ''' <summary>
    ''' PRO variable literal with nine keys: M1044, P1201, P1770, P4100, P4200, P4101, P4201, I1100
    ''' and I1200. It has the same key set as the BASIC literal and differs from it in two values
    ''' only: M1044 is 0 here and 1 there, and P1201 is 1 here and 0 there. Every other PRO entry is
    ''' 0.
    ''' </summary>
    Private _PRO_Variables_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>M1044</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1201</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1770</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4101</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4201</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed PRO table. As shipped, the PRO and BASIC tables carry the same nine keys, so any key
    ''' found in one is also present in the other.
    ''' </summary>
    Private _PRO_Variables As ObservableDictionary(Of String, String)

    ''' <summary>
    ''' BASIC variable literal with the same nine keys as PRO. Here M1044 is 1 and P1201 is 0. The
    ''' other seven, from P1770 to I1200, are 0 as in PRO.
    ''' </summary>
    Private _BASIC_Variables_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>M1044</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1201</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1770</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4101</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4201</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>0</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed BASIC table; it is Nothing if its literal threw while deserializing. It is built
    ''' after PRO and before CONDOR, but none of the three reads another, so the order has no effect
    ''' on their contents.
    ''' </summary>
    Private _BASIC_Variables As ObservableDictionary(Of String, String)

    ''' <summary>
    ''' CONDOR variable literal with seven keys: the PRO and BASIC set minus M1044 and P1201. Every
    ''' value here is nonzero where PRO and BASIC hold 0; for example, P4101 is 6400, P4201 is 16000
    ''' and P4100 is 2. A lookup of M1044 or P1201 in this table finds no entry.
    ''' </summary>
    Private _CONDOR_Variables_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P1770</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>2</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4101</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>6400</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>P4201</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>16000</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1100</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <string>I1200</string>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>1</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed CONDOR table. CONDOR has only this variable table here, with no command or
    ''' abbreviation table, although Type_Names lists CONDOR under key 5.
    ''' </summary>
    Private _CONDOR_Variables As ObservableDictionary(Of String, String)

    ''' <summary>
    ''' Integer-keyed literal: its keys are written as int elements instead of string elements,
    ''' which is why the constructor builds a second serializer for it. Seven entries map 0 to 6
    ''' onto WPC2000, WPC2010, WPC2020, WPC2030, WPC2040, CONDOR and WPC2050 in that order. Key 5 is
    ''' CONDOR and key 6 is WPC2050, so the integers do not follow the digits in the names. Of these
    ''' seven names, only WPC2030 and WPC2040 have command tables in this class.
    ''' </summary>
    Private _Type_Names_defaults As String =
        "<?xml version=""1.0"" encoding=""utf-16""?>" &
        "                    <dictionary>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>0</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2000</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>1</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2010</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>2</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2020</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>3</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2030</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>4</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2040</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>5</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>CONDOR</string>" &
        "                            </value>" &
        "                        </item>" &
        "                        <item>" &
        "                            <key>" &
        "                                <int>6</int>" &
        "                            </key>" &
        "                            <value>" &
        "                                <string>WPC2050</string>" &
        "                            </value>" &
        "                        </item>" &
        "                    </dictionary>"
    ''' <summary>
    ''' Parsed type-name table. As shipped, any integer outside 0 to 6 has no entry.
    ''' </summary>
    Private _Type_Names As ObservableDictionary(Of Integer, String)

    ''' <summary>
    ''' VB runs the field initializers before this body, so every defaults literal already holds its
    ''' text when it is read here. The ten dictionaries are built one Try block at a time. An
    ''' exception in one block is caught and discarded, leaving that field Nothing, and the next
    ''' block still runs. A literal that fails to parse therefore does not make the constructor
    ''' throw; the only sign of it is a property that returns Nothing.
    ''' </summary>
    Public Sub New()
        ' One serializer bound to ObservableDictionary(Of String, String) is created once and
        ' reused for all nine string-keyed tables. It is created outside every Try block, so if
        ' XmlSerializer cannot handle that type, the exception leaves the constructor instead of
        ' being swallowed.
        Dim ser As XmlSerializer = New XmlSerializer(GetType(ObservableDictionary(Of String, String)))
        ' First of nine blocks with the same pattern: wrap the literal in a StringReader,
        ' deserialize it, cast the result and store it. Using disposes the reader even when
        ' Deserialize throws, before the empty Catch takes over.
        Try
            ' A StringReader supplies characters, not bytes. The utf-16 in each literal's XML
            ' declaration is therefore not used to decode anything, and the text parses the same
            ' whatever that attribute says.
            Using reader As New StringReader(_WPC2030_Commands_defaults)
                ' DirectCast requires the returned object to be this exact dictionary type or a
                ' subclass of it. The serializer was built for this type, so a successful
                ' Deserialize meets that. Any mismatch would raise InvalidCastException, which
                ' lands in the same empty Catch and leaves the field Nothing.
                _WPC2030_Commands =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' The abbreviation table has its own Try, so it is built even if the command table above
        ' failed, and the reverse holds too.
        Try
            ' Reuses ser with a fresh StringReader. XmlSerializer keeps no reading position
            ' between Deserialize calls, so the previous block's reader has no effect here.
            Using reader As New StringReader(_WPC2030_Command_prefixes_defaults)
                ' This assignment happens only when Deserialize and the cast both succeed.
                ' Otherwise the field keeps the Nothing it had before the constructor ran, because
                ' nothing else writes it earlier.
                _WPC2030_Command_prefixes =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' An exception here is discarded along with its message. If WPC2030_Variables turns out
        ' Nothing, the cause has to be found by deserializing _WPC2030_Variables_defaults outside
        ' this constructor.
        Try
            ' The 16-item variable literal uses the same serializer as the command tables because
            ' it has the same XML shape: string keys and string values inside item, key and value
            ' elements.
            Using reader As New StringReader(_WPC2030_Variables_defaults)
                ' The dictionary holds text values only after this point; converting them to
                ' numbers is left to whoever reads them.
                _WPC2030_Variables =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' Start of the WPC2040 group, built in the same order as WPC2030: commands, then
        ' abbreviations, then variables. No block reads a field set by another, so reordering the
        ' blocks would not change any result.
        Try
            ' Deserializes the 41-item WPC2040 command literal, the only command table that
            ' contains CPU.
            Using reader As New StringReader(_WPC2040_Commands_defaults)
                ' Stored in its own field. The WPC2030 command dictionary built earlier is a
                ' distinct object, even where keys and values coincide.
                _WPC2040_Commands =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' WPC2040 abbreviation block. Its literal carries the same 14 pairs as the WPC2030 one but
        ' is parsed into a separate dictionary, so later edits to one do not reach the other.
        Try
            ' Same serializer instance as the blocks above, with a new reader over the WPC2040
            ' abbreviation text.
            Using reader As New StringReader(_WPC2040_Command_prefixes_defaults)
                ' After this line the field is Nothing only if Deserialize or the cast threw; an
                ' empty but well-formed dictionary element would instead give an empty table.
                _WPC2040_Command_prefixes =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' WPC2040 variables block, the last of the per-family tables before PRO, BASIC and CONDOR.
        Try
            ' Parses the 23-item literal, including the seven keys that the WPC2030 variable table
            ' lacks.
            Using reader As New StringReader(_WPC2040_Variables_defaults)
                ' Independent of WPC2030_Variables: changing P1022 through one property leaves the
                ' other table's P1022 at its shipped text.
                _WPC2040_Variables =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' PRO, BASIC and CONDOR come next. They have variable tables only, and all three go
        ' through the same string-keyed serializer used above.
        Try
            ' Reads the nine-item PRO literal.
            Using reader As New StringReader(_PRO_Variables_defaults)
                ' Receives the PRO table, whose keys match BASIC exactly and whose values differ
                ' from BASIC only at M1044 and P1201.
                _PRO_Variables =
                DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' A separate Try means a failure in the PRO block does not stop BASIC from being built,
        ' and the reverse also holds.
        Try
            ' Reads the nine-item BASIC literal, with the same keys as PRO.
            Using reader As New StringReader(_BASIC_Variables_defaults)
                ' Receives the BASIC table; M1044 ends up "1" and P1201 "0" as text values.
                _BASIC_Variables =
                DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' Last string-keyed block. The serializer is replaced right after it, so any further
        ' string-keyed table has to be deserialized before that swap or with its own serializer.
        Try
            ' Reads the seven-item CONDOR literal, which has no M1044 or P1201 entry.
            Using reader As New StringReader(_CONDOR_Variables_defaults)
                ' Receives the CONDOR table, whose seven values are all nonzero as shipped.
                _CONDOR_Variables =
                DirectCast(ser.Deserialize(reader), ObservableDictionary(Of String, String))
            End Using
        Catch ex As Exception

        End Try

        ' An XmlSerializer is tied to one type when it is created, so the Integer-keyed table
        ' needs a serializer built for ObservableDictionary(Of Integer, String). Like the first
        ' serializer, this one is created outside any Try, so an exception here leaves the
        ' constructor.
        ser = New XmlSerializer(GetType(ObservableDictionary(Of Integer, String)))
        ' Type-name block, the only one with Integer keys.
        Try
            ' The literal's int key elements become Integer keys 0 to 6.
            Using reader As New StringReader(_Type_Names_defaults)
                ' The cast targets the Integer-keyed type. DirectCast to the String-keyed type
                ' would throw, because the two generic instantiations are unrelated types even
                ' though both literals share the same outer element names.
                _Type_Names =
                    DirectCast(ser.Deserialize(reader), ObservableDictionary(Of Integer, String))
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Exposes the WPC2030 command dictionary by reference; the getter returns the field itself,
    ''' not a copy.
    ''' </summary>
    Public Property WPC2030_Commands As ObservableDictionary(Of String, String)
        Get
            ' Callers get the live dictionary: adding, removing or changing an entry through it
            ' changes what every later caller of this property sees. Returns Nothing if
            ' deserializing the command literal failed in the constructor.
            Return _WPC2030_Commands
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Replaces the reference with no validation; Nothing is accepted. This class raises no
            ' notification on the swap, so code still holding the previous dictionary keeps
            ' reading the previous contents.
            _WPC2030_Commands = value
        End Set
    End Property

    ''' <summary>
    ''' The WPC2030 abbreviation table, read or replaced as a whole.
    ''' </summary>
    Public Property WPC2030_Command_prefixes As ObservableDictionary(Of String, String)
        Get
            ' Returns the live table. As shipped, its values name keys of WPC2030_Commands, but
            ' nothing here keeps that true after edits to either dictionary.
            Return _WPC2030_Command_prefixes
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Assigning a new table does not touch WPC2030_Commands. Any value in the new table
            ' that names a command absent there has no matching command entry.
            _WPC2030_Command_prefixes = value
        End Set
    End Property

    ''' <summary>
    ''' WPC2030 variable values, held as text keyed by variable name.
    ''' </summary>
    Public Property WPC2030_Variables As ObservableDictionary(Of String, String)
        Get
            ' Returns the dictionary built from the 16-item literal, or whatever was last assigned
            ' through the setter.
            Return _WPC2030_Variables
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Swaps the whole table. Changing one variable through the returned dictionary instead
            ' keeps every holder of that reference in step.
            _WPC2030_Variables = value
        End Set
    End Property

    ''' <summary>
    ''' WPC2040 command replies, including the CPU entry that the WPC2030 table lacks.
    ''' </summary>
    Public Property WPC2040_Commands As ObservableDictionary(Of String, String)
        Get
            ' Returns the same instance on every call until the setter runs.
            Return _WPC2040_Commands
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Nothing checks that the new table still has keys such as VERSION or CPU, so code
            ' looking them up must handle a missing key.
            _WPC2040_Commands = value
        End Set
    End Property

    ''' <summary>
    ''' The WPC2040 abbreviation table, separate from the WPC2030 one even though both start with
    ''' the same 14 pairs.
    ''' </summary>
    Public Property WPC2040_Command_prefixes As ObservableDictionary(Of String, String)
        Get
            ' Returns the live table, or Nothing if its block in the constructor failed.
            Return _WPC2040_Command_prefixes
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Replacing this table leaves WPC2040_Commands as it was, so the abbreviations and
            ' command keys are kept in step only by whoever assigns them.
            _WPC2040_Command_prefixes = value
        End Set
    End Property

    ''' <summary>
    ''' WPC2040 variable values: 23 text entries as shipped.
    ''' </summary>
    Public Property WPC2040_Variables As ObservableDictionary(Of String, String)
        Get
            ' Returns the dictionary that holds the seven keys found only in the WPC2040
            ' variables, such as M2002 and I2172.
            Return _WPC2040_Variables
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Stores the given dictionary as is; Nothing is accepted and later makes the getter
            ' return Nothing.
            _WPC2040_Variables = value
        End Set
    End Property

    ''' <summary>
    ''' PRO variable table with nine keys as shipped.
    ''' </summary>
    Public Property PRO_Variables As ObservableDictionary(Of String, String)
        Get
            ' Returns the live PRO dictionary; changes made through it are seen by every later
            ' caller of this property on the same instance.
            Return _PRO_Variables
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' No check keeps the PRO keys in step with BASIC after a replacement, although the
            ' shipped tables share all nine keys.
            _PRO_Variables = value
        End Set
    End Property

    ''' <summary>
    ''' BASIC variable table, with the same nine keys as PRO as shipped.
    ''' </summary>
    Public Property BASIC_Variables As ObservableDictionary(Of String, String)
        Get
            ' Returns the live BASIC dictionary, or Nothing if its literal failed to parse in the
            ' constructor.
            Return _BASIC_Variables
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Replaces the reference only; the PRO and CONDOR tables are unaffected.
            _BASIC_Variables = value
        End Set
    End Property

    ''' <summary>
    ''' CONDOR variable table with seven keys, lacking M1044 and P1201.
    ''' </summary>
    Public Property CONDOR_Variables As ObservableDictionary(Of String, String)
        Get
            ' Returns the live CONDOR dictionary. As shipped, looking up M1044 or P1201 here finds
            ' no entry.
            Return _CONDOR_Variables
        End Get
        Set(value As ObservableDictionary(Of String, String))
            ' Stores the given dictionary without validation and raises no change notification
            ' from this class.
            _CONDOR_Variables = value
        End Set
    End Property

    ''' <summary>
    ''' Integer-keyed name table: 0 to 6 map to WPC2000 up to WPC2050, with 5 mapped to CONDOR.
    ''' </summary>
    Public Property Type_Names As ObservableDictionary(Of Integer, String)
        Get
            ' Returns the live table. An integer outside the keys it holds has no entry, and the
            ' getter returns Nothing if the constructor's Integer-keyed block failed.
            Return _Type_Names
        End Get
        Set(value As ObservableDictionary(Of Integer, String))
            ' Swaps the whole name table. Editing the returned dictionary instead keeps existing
            ' holders of the reference up to date.
            _Type_Names = value
        End Set
    End Property

End Class
End Namespace
