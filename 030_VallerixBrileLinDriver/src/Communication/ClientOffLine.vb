' Emulates a controller for off-line mode: command text is parsed byte by byte and answered from
' in-memory tables of commands, command prefixes and variables, and no device is contacted. Open
' chooses those tables by controller type and option, and it must run before WriteBuffer or
' GetResponse because the parsing helpers index the shared dictionaries it fills. WriteBuffer
' splits its input on CR and passes each line to GetResponse. GetResponse's state machine sends
' each token to a helper for single or ranged queries, assignments, definitions, plain commands or
' command arguments, then joins their replies and appends ACK. All state is Shared, including the
' PLC open/close state carried between calls, so the class behaves as one global emulated device.
' The probe, move and gathering entry points only trace and return 0.
#Region "Imports"

Imports System.Text
Imports Vallerix.Cmm.Driver.Interface.v400
Imports System.Globalization
Imports Vallerix.Cmm.Server.Interface.Properties
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.OffLine
Imports Vallerix.Diagnostics

#End Region

Namespace Communication
Friend Class ClientOffLine

#Region "Public Members"
    ''' <summary>
    ''' Mirrors _IsConnected, which Open sets and Close clears; the parsing methods never read it.
    ''' </summary>
    Public Shared ReadOnly Property IsConnected
        Get
            Return _IsConnected
        End Get
    End Property
#End Region

#Region "Internal (Driver) Functions"
    ''' <summary>
    ''' Rebuilds the tables only when the controller type or option differs from the previous Open,
    ''' or when the command or variable table has not been loaded. A repeated Open with the same
    ''' settings therefore keeps every value assigned since the last rebuild. It always marks the
    ''' client connected and returns 0, even for an unsupported type.
    ''' </summary>
    Shared Function Open(ByVal pConfiguration As Connection.OffLine.OffLine, ByVal pData As PmacOffLineData) As Integer
        _IsConnected = True
        If _controller_type <> pConfiguration.Controller_Type _
        Or _controller_model <> pConfiguration.Controller_Opt _
        Or _commands Is Nothing _
        Or _variables Is Nothing Then
            _controller_type = pConfiguration.Controller_Type
            _controller_model = pConfiguration.Controller_Opt
            Select Case _controller_type
                Case Controller_Types.WPC2030
                    ' Both tables come straight from pData for this type; the I, P, Q and M
                    ' fallback variables are created separately below.
                    _commands = pData.WPC2030_Commands
                    _command_prefixes = pData.WPC2030_Command_prefixes
                    _variables = pData.WPC2030_Variables
                    _variables_temp = New Collections.ObservableDictionary(Of String, Double)
                    ' Creates I0 to I1023, P0 to P1023, Q0 to Q1023 and M0 to M1023 at zero: 1024
                    ' names per letter, 4096 in total. Query and assignment use them only for
                    ' names missing from _variables.
                    AddVariables(_variables_temp, 1023, 1023, 1023, 1023)
                Case Controller_Types.WPC2040, Controller_Types.CONDOR
                    _commands = pData.WPC2040_Commands
                    _command_prefixes = pData.WPC2040_Command_prefixes
                    ' The option overlay and then the CONDOR overlay are merged into this
                    ' dictionary, and each overwrites matching keys. For a CONDOR controller the
                    ' CONDOR values therefore win over the PRO or BASIC values with the same key.
                    _variables = pData.WPC2040_Variables
                    _variables_temp = New Collections.ObservableDictionary(Of String, Double)
                    If pConfiguration.Controller_Opt = Controller_Opt.PRO Then
                        For Each key As String In pData.PRO_Variables.Keys
                            If _variables.ContainsKey(key) Then
                                _variables.Item(key) = pData.PRO_Variables.Item(key)
                            Else
                                _variables.Add(key, pData.PRO_Variables.Item(key))
                            End If
                        Next
                    Else
                        For Each key As String In pData.BASIC_Variables.Keys
                            If _variables.ContainsKey(key) Then
                                _variables.Item(key) = pData.BASIC_Variables.Item(key)
                            Else
                                _variables.Add(key, pData.BASIC_Variables.Item(key))
                            End If
                        Next
                    End If
                    If _controller_type = Controller_Types.CONDOR Then
                        For Each key As String In pData.CONDOR_Variables.Keys
                            If _variables.ContainsKey(key) Then
                                _variables.Item(key) = pData.CONDOR_Variables.Item(key)
                            Else
                                _variables.Add(key, pData.CONDOR_Variables.Item(key))
                            End If
                        Next
                    End If
                    ' Here the limit is 8191, so each letter gets 8192 names (I0 to I8191, and so
                    ' on), 32768 in total.
                    AddVariables(_variables_temp, 8191, 8191, 8191, 8191)
                ' An unknown type gets empty tables. Every named command then answers BEL ERR003,
                ' and every variable query or assignment throws "Illegal parameter".
                Case Else
                    Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 7, _
                                      "Open ClientOffLine wrong controller type (" & pConfiguration.Controller_Type & ")")
                    _commands = New Collections.ObservableDictionary(Of String, String)
                    _command_prefixes = New Collections.ObservableDictionary(Of String, String)
                    _variables = New Collections.ObservableDictionary(Of String, String)
                    _variables_temp = New Collections.ObservableDictionary(Of String, Double)
            End Select
        End If
        ' Logged on every Open, whether or not the tables were rebuilt.
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 7, _
                         "Open ClientOffLine controller type (" & pConfiguration.Controller_Type & ")")
        Return 0
    End Function

    ''' <summary>
    ''' Nothing is buffered in off-line mode, so there is nothing to flush.
    ''' </summary>
    Shared Function Flush() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Walks the bytes with a state machine and builds each token in command. Helpers receive
    ''' command ByRef and leave it empty, or set it to "ARG:" when arguments must follow. Many
    ''' branches step index back by one so the byte that ended a token is parsed again as the start
    ''' of the next one. Returns the reply length including the trailing ACK, -1 when the reply
    ''' begins with BEL, and 0 for Nothing input without touching resp.
    ''' </summary>
    Shared Function GetResponse(ByVal data As Byte(), ByRef resp As Byte()) As Integer
        Dim byteData As Byte
        Dim c As String
        Dim responseStr As String = Nothing
        ' plc_state is carried over between calls in _plc_state, so an OPEN PLC … CLOSE sequence
        ' is followed across buffers. WriteBuffer passes each CR-separated line separately, and a
        ' call that starts with a program open collects its text as a program line.
        Dim plc_state As PLCstates = _plc_state
        ' Set when a '$' is read, so hex letters A to F are accepted as part of an assignment
        ' value or argument; cleared after each dispatch.
        Dim isPlC4 As Boolean
        Dim parserState As ParserStates
        Dim index As Integer = 0
        Dim dataLength As Integer = 0
        parserState = ParserStates.START_NEW_COMMAND
        ' If an earlier call left a PLC or program open, this buffer is taken as one program line
        ' from its first byte.
        If plc_state = PLCstates.OPEN_PLC Then
            parserState = ParserStates.COMMAND_PROGRAM
        End If
        Dim command As String = Nothing
        If Not data Is Nothing Then
            Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 2, data)
            dataLength = data.Length
            While index < dataLength
                Select Case parserState
                    Case ParserStates.START_NEW_COMMAND
                        byteData = data(index)
                        Select Case byteData
                            ' I, P, M or Q followed directly by a digit starts a variable
                            ' reference. "P12" goes to VARIABLE, while "PLC" stays a named command
                            ' because 'L' is not a digit.
                            Case Asc("i"), Asc("I"), Asc("p"), Asc("P"), Asc("m"), Asc("M"), Asc("q"), Asc("Q")
                                command = command & Chr(byteData)
                                parserState = ParserStates.COMMAND
                                If index + 1 < dataLength Then
                                    If Char.IsNumber(Chr(data(index + 1))) Then
                                        parserState = ParserStates.VARIABLE
                                    End If
                                End If
                            Case Asc("&")
                                command = command & Chr(byteData)
                                parserState = ParserStates.COORDINATE_SYSTEM
                            Case Asc("#")
                                command = command & Chr(byteData)
                                parserState = ParserStates.MOTOR
                            ' Spaces between tokens are skipped, and '/' or ';' at a token start
                            ' begins a comment that lasts until CR.
                            Case Asc(" ")
                            Case Asc("/"), Asc(";")
                                parserState = ParserStates.COMMENT
                            ' Here command holds only the CR, or CR appended to leftover text. If
                            ' the tables lack it, ProcessCommand's CR case answers the text
                            ' "ERROR" followed by CR, not the BEL form.
                            Case Asc(vbCr)
                                command = command & Chr(byteData)
                                c = ProcessCommand(command, plc_state)
                                ' An error reply replaces everything gathered so far and stops
                                ' parsing, so the caller sees only the BEL message.
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                            ' Any other leading byte, such as a letter or a control character,
                            ' begins a named command.
                            Case Else
                                command = command & Chr(byteData)
                                parserState = ParserStates.COMMAND
                        End Select
                    ' Digits extend the variable number, and spaces are dropped, so "P1 2" is read
                    ' as P12. '=' starts an assignment, '-' starts a "->" definition, and '.'
                    ' turns the reference into a range such as "P1..5". Any other byte ends a
                    ' plain query and is parsed again.
                    Case ParserStates.VARIABLE
                        byteData = data(index)
                        If (byteData >= Asc("0")) And (byteData <= Asc("9")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc(" ") Then
                        ElseIf byteData = Asc("=") Then
                            command = command & Chr(byteData)
                            parserState = ParserStates.ASSIGNMENT
                        ElseIf byteData = Asc("-") Then
                            command = command & Chr(byteData)
                            parserState = ParserStates.VARIABLE_DEFINITION
                        ElseIf byteData = Asc(".") Then
                            command = command & Chr(byteData)
                            parserState = ParserStates.VARIABLES
                        Else
                            responseStr = responseStr & ProcessQuery(command)
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    ' Every '.' is kept, so "P1..5" arrives whole at the range helpers. Unlike
                    ' VARIABLE, a space here ends the range query.
                    Case ParserStates.VARIABLES
                        byteData = data(index)
                        If (byteData >= Asc("0")) And (byteData <= Asc("9")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc("=") Then
                            command = command & Chr(byteData)
                            parserState = ParserStates.ASSIGNMENTS
                        ElseIf byteData = Asc("-") Then
                            command = command & Chr(byteData)
                            parserState = ParserStates.VARIABLE_DEFINITIONS
                        ElseIf byteData = Asc(".") Then
                            command = command & Chr(byteData)
                        Else
                            responseStr = responseStr & ProcessQueries(command)
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    ' Definition text runs until a space, a comment character or one of I, P, M,
                    ' Q, and that byte is parsed again. For example "P1->M5" is dispatched as
                    ' "P1->", and "M5" then becomes a query.
                    Case ParserStates.VARIABLE_DEFINITION, ParserStates.VARIABLE_DEFINITIONS
                        byteData = data(index)
                        Select Case byteData
                            Case Asc(" "), Asc(";"), Asc("/"), Asc("i"), Asc("I"), Asc("p"), Asc("P"), Asc("m"), Asc("M"), Asc("q"), Asc("Q")
                                If parserState = ParserStates.VARIABLE_DEFINITION Then
                                    responseStr = responseStr & ProcessDefinition(command)
                                Else
                                    responseStr = responseStr & ProcessDefinitions(command)
                                End If
                                parserState = ParserStates.START_NEW_COMMAND
                                index -= 1
                            ' A CR also ends the definition but is consumed here rather than
                            ' parsed again.
                            Case Asc(vbCr)
                                If parserState = ParserStates.VARIABLE_DEFINITION Then
                                    responseStr = responseStr & ProcessDefinition(command)
                                Else
                                    responseStr = responseStr & ProcessDefinitions(command)
                                End If
                                parserState = ParserStates.START_NEW_COMMAND
                            Case Else
                                command = command & Chr(byteData)
                        End Select
                    ' Collects "&" and its digits, then parses the next byte again with command
                    ' still holding them. "&1B" therefore reaches ProcessCommand whole, and it
                    ' strips "&1" before looking up "B". MOTOR does the same with '#'.
                    Case ParserStates.COORDINATE_SYSTEM
                        byteData = data(index)
                        If (byteData >= Asc("0")) And (byteData <= Asc("9")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc(" ") Then
                        Else
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    Case ParserStates.MOTOR
                        byteData = data(index)
                        If (byteData >= Asc("0")) And (byteData <= Asc("9")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc(" ") Then
                        Else
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    ' Accepts digits, '.', '-' and, after a '$', hex letters, so "P1=$1F" is
                    ' collected whole. Any other byte dispatches the assignment and is parsed
                    ' again.
                    Case ParserStates.ASSIGNMENT
                        byteData = data(index)
                        If (byteData >= Asc("0") And byteData <= Asc("9")) Or (byteData = Asc(".")) Or (byteData = Asc("-")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc("$") Then
                            isPlC4 = True
                            command = command & Chr(byteData)
                        ElseIf isPlC4 And ((byteData >= Asc("A") And byteData <= Asc("F")) Or (byteData >= Asc("a") And byteData <= Asc("f"))) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc(" ") Then
                        Else
                            responseStr = responseStr & ProcessAssignment(command)
                            isPlC4 = False
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    ' Same value rules as ASSIGNMENT, but the text has a range form such as
                    ' "P1..3=5" and goes to ProcessAssignments.
                    Case ParserStates.ASSIGNMENTS
                        byteData = data(index)
                        If (byteData >= Asc("0") And byteData <= Asc("9")) Or (byteData = Asc(".")) Or (byteData = Asc("-")) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc("$") Then
                            isPlC4 = True
                            command = command & Chr(byteData)
                        ElseIf isPlC4 And ((byteData >= Asc("A") And byteData <= Asc("F")) Or (byteData >= Asc("a") And byteData <= Asc("f"))) Then
                            command = command & Chr(byteData)
                        ElseIf byteData = Asc(" ") Then
                        Else
                            responseStr = responseStr & ProcessAssignments(command)
                            isPlC4 = False
                            parserState = ParserStates.START_NEW_COMMAND
                            index -= 1
                        End If
                    ' Name characters accumulate until a CR, space, colon, comment start or digit
                    ' ends the command name.
                    Case ParserStates.COMMAND
                        byteData = data(index)
                        Select Case byteData
                            ' ProcessCommand leaves command either empty or "ARG:". When empty,
                            ' the CR is stepped back and parsed again in START_NEW_COMMAND, where
                            ' it is dispatched on its own as a CR command.
                            Case Asc(vbCr)
                                'the command does not require a parameter, OR, has not been given enough parameters
                                c = ProcessCommand(command, plc_state)
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                                If command = "" Then
                                    parserState = ParserStates.START_NEW_COMMAND
                                    index -= 1
                                    'no command after processing the proposed command, then start a new command
                                Else
                                    ' Reached when the command expects arguments but the line
                                    ' ended first. The whole reply becomes BEL, so GetResponse
                                    ' returns -1.
                                    responseStr = Chr(7)
                                    'some command after processing the proposed command, then error
                                    Exit While
                                End If
                            Case Asc(" ")
                                'command without parameters, OR, command with parameters, calling for the first parameter
                                c = ProcessCommand(command, plc_state)
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                                ' An empty command means the command is complete. "ARG:" means its
                                ' arguments follow the space and are collected in COMMAND_ARG.
                                If command = "" Then
                                    parserState = ParserStates.START_NEW_COMMAND
                                    'no command after processing the proposed command, then start a new command
                                ElseIf command = "ARG:" Then
                                    parserState = ParserStates.COMMAND_ARG
                                End If
                            Case Asc(":")
                                ' The colon is appended before the lookup, so commands entered
                                ' this way are looked up with their trailing colon in the tables.
                                command = command & Chr(byteData)
                                c = ProcessCommand(command, plc_state)
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                                If command = "" Then
                                    parserState = ParserStates.START_NEW_COMMAND
                                    'no command after processing the proposed command, then start a new command
                                ElseIf command = "ARG:" Then
                                    parserState = ParserStates.COMMAND_ARG
                                End If
                            Case Asc(";"), Asc("/")
                                ' A single '/' inside a name stays part of it, as does a '/' that
                                ' is the last byte of the data. Only "//" or ';' ends the command
                                ' and starts a comment.
                                If byteData = Asc("/") Then
                                    If index + 1 < dataLength Then
                                        If data(index + 1) = Asc("/") Then
                                            c = ProcessCommand(command, plc_state)
                                            If ProcessError(c) Then
                                                responseStr = c
                                                Exit While
                                            Else
                                                responseStr = responseStr + c
                                            End If
                                            parserState = ParserStates.COMMENT
                                            index -= 1
                                        Else
                                            command = command & Chr(byteData)
                                        End If
                                    Else
                                        command = command & Chr(byteData)
                                    End If
                                Else
                                    c = ProcessCommand(command, plc_state)
                                    If ProcessError(c) Then
                                        responseStr = c
                                        Exit While
                                    Else
                                        responseStr = responseStr + c
                                    End If
                                    parserState = ParserStates.COMMENT
                                    index -= 1
                                End If
                            ' A digit ends the name and is parsed again. It becomes the first
                            ' argument if the command expects arguments; otherwise it starts a new
                            ' token.
                            Case Asc("0") To Asc("9"), Asc(":")
                                c = ProcessCommand(command, plc_state)
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                                If command = "" Then
                                    parserState = ParserStates.START_NEW_COMMAND
                                    'no command after processing the proposed command, then start a new command
                                ElseIf command = "ARG:" Then
                                    parserState = ParserStates.COMMAND_ARG
                                    'response of a command with parameters, then execute the command with parameters as such
                                Else
                                    'response to a command without parameters, then ignore the command without parameters and start a new command with parameters
                                    Beep()
                                End If
                                index -= 1
                            Case Else
                                command = command & Chr(byteData)
                        End Select
                    ' Arguments are appended to the "ARG:" marker, as in "ARG:10,20".
                    ' ProcessCommandArg only traces the text after the last colon and returns
                    ' Nothing, so arguments add no reply text.
                    Case ParserStates.COMMAND_ARG
                        byteData = data(index)
                        Select Case byteData
                            ' ProcessCommandArg always clears command, so the state returns to
                            ' START_NEW_COMMAND and the CR is parsed again there.
                            Case Asc(vbCr)
                                'command with parameters, then execute the command with parameters
                                responseStr = responseStr + ProcessCommandArg(command)
                                isPlC4 = False
                                If command = "" Then
                                    'the command does not require any parameter
                                    parserState = ParserStates.START_NEW_COMMAND
                                    index -= 1
                                End If
                            Case Asc(" ")
                                'command with parameters, then execute the command with parameters
                                responseStr = responseStr + ProcessCommandArg(command)
                                isPlC4 = False
                                If command = "" Then
                                    'the command does not require any parameter
                                    parserState = ParserStates.START_NEW_COMMAND
                                End If
                            Case Asc(";"), Asc("/")
                                If byteData = Asc("/") Then
                                    If index + 1 < dataLength Then
                                        If data(index + 1) = Asc("/") Then
                                            responseStr = responseStr + ProcessCommandArg(command)
                                            isPlC4 = False
                                            parserState = ParserStates.COMMENT
                                            index -= 1
                                        Else
                                            command = command & Chr(byteData)
                                        End If
                                    Else
                                        command = command & Chr(byteData)
                                    End If
                                Else
                                    responseStr = responseStr + ProcessCommandArg(command)
                                    isPlC4 = False
                                    parserState = ParserStates.COMMENT
                                    index -= 1
                                End If
                            ' Digits, '.' and ',' make up argument lists such as "10.5,20".
                            Case Asc("0") To Asc("9"), Asc("."), Asc(",")
                                command = command & Chr(byteData)
                            Case Asc("$")
                                isPlC4 = True
                                command = command & Chr(byteData)
                            ' Hex letters count as argument text only after a '$'. Otherwise they
                            ' end the arguments and are parsed again as a new token.
                            Case Asc("a") To Asc("f"), Asc("A") To Asc("F")
                                If isPlC4 Then
                                    command = command & Chr(byteData)
                                Else
                                    responseStr = responseStr + ProcessCommandArg(command)
                                    isPlC4 = False
                                    If command = "" Then
                                        'the command does not require any parameter
                                        parserState = ParserStates.START_NEW_COMMAND
                                    Else
                                        Beep()
                                    End If
                                    index -= 1
                                End If
                            Case Else
                                responseStr = responseStr + ProcessCommandArg(command)
                                isPlC4 = False
                                If command = "" Then
                                    'the command does not require any parameter
                                    parserState = ParserStates.START_NEW_COMMAND
                                Else
                                    Beep()
                                End If
                                index -= 1
                        End Select
                        ' Once the arguments end while a PLC is open, parsing returns to
                        ' collecting program text.
                        If parserState <> ParserStates.COMMAND_ARG Then
                            If plc_state = PLCstates.OPEN_PLC Then
                                parserState = ParserStates.COMMAND_PROGRAM
                            End If
                        End If
                    ' Every byte up to CR belongs to one program line, which ProcessCommand
                    ' receives with the PLC open, so its reply is blanked. Program mode ends only
                    ' after a line reading CLOSE.
                    Case ParserStates.COMMAND_PROGRAM
                        byteData = data(index)
                        Select Case byteData
                            Case Asc(vbCr)
                                c = ProcessCommand(command, plc_state)
                                If ProcessError(c) Then
                                    responseStr = c
                                    Exit While
                                Else
                                    responseStr = responseStr + c
                                End If
                                If plc_state = PLCstates.OPEN_PLC Then
                                Else
                                    parserState = ParserStates.START_NEW_COMMAND
                                End If
                            Case Else
                                command = command & Chr(byteData)
                        End Select
                    ' Comment bytes are ignored, and the terminating CR is stepped back so it is
                    ' handled as a new token.
                    Case ParserStates.COMMENT
                        byteData = data(index)
                        Select Case byteData
                            Case Asc(vbCr)
                                parserState = ParserStates.START_NEW_COMMAND
                                index -= 1
                        End Select
                End Select
                index += 1
            End While
            ' WriteBuffer passes lines without their CR, so a pending token is dispatched here
            ' according to the state it stopped in. An empty or Nothing command compares equal to
            ' "" and is skipped.
            If command <> "" Then
                Select Case parserState
                    Case ParserStates.VARIABLE
                        responseStr = responseStr & ProcessQuery(command)
                    Case ParserStates.VARIABLES
                        responseStr = responseStr & ProcessQueries(command)
                    Case ParserStates.ASSIGNMENT
                        responseStr = responseStr & ProcessAssignment(command)
                    Case ParserStates.ASSIGNMENTS
                        responseStr = responseStr & ProcessAssignments(command)
                    Case ParserStates.VARIABLE_DEFINITION
                        responseStr = responseStr & ProcessDefinition(command)
                    Case ParserStates.VARIABLE_DEFINITIONS
                        responseStr = responseStr & ProcessDefinitions(command)
                    Case ParserStates.COORDINATE_SYSTEM, ParserStates.MOTOR, ParserStates.COMMAND, ParserStates.COMMENT
                        c = ProcessCommand(command, plc_state)
                        If ProcessError(c) Then
                            responseStr = c
                        Else
                            responseStr = responseStr + c
                        End If
                    Case ParserStates.COMMAND_ARG
                        responseStr = responseStr & ProcessCommandArg(command)
                    ' Covers START_NEW_COMMAND and COMMAND_PROGRAM, so a program line without a CR
                    ' is still run here.
                    Case Else
                        'the command may be a command without any parameters or a command with parameters, of which only the first has been entered, in either case, the command should be processed
                        c = ProcessCommand(command, plc_state)
                        If ProcessError(c) Then
                            responseStr = c
                        Else
                            responseStr = responseStr + c
                        End If
                End Select
            End If
            ' Kept for the next call, so a program opened in one line continues into the following
            ' lines.
            _plc_state = plc_state
            ' ACK ends every reply to non-null data. For example, querying "P1" holding "0" gives
            ' "0", CR, ACK, and the method returns 3.
            responseStr = responseStr & Chr(6)
            resp = Encoding.ASCII.GetBytes(responseStr)
            Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 3, resp)
            ' resp(0) is BEL only when an error reply replaced the collected text.
            If Chr(resp(0)) = Chr(7) Then
                Return -1
            Else
                Return responseStr.Length
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Splits the text on CR and parses each non-empty line separately; replies are discarded. The
    ''' first line that yields a negative count stops the loop, and that count is returned.
    ''' </summary>
    Shared Function WriteBuffer(ByVal data As Byte()) As Integer
#Region "Code"

        Dim cmd As String
        Dim b_s() As Byte
        Dim c As String()
        Dim response As Byte() = Nothing
        If Not data Is Nothing AndAlso data.Length > 0 Then
            cmd = Encoding.ASCII.GetString(data)
            ' Splitting removes the CR, so GetResponse sees each line without one and relies on
            ' its end-of-data dispatch.
            c = Split(cmd, vbCr)
            For Each s As String In c
                If s <> "" Then
                    b_s = Encoding.ASCII.GetBytes(s)
                    Dim count As Integer = GetResponse(b_s, response)
                    If count < 0 Then
                        Return count
                    End If
                End If
            Next
        End If
        ' Reached only when no line failed; the raw input is traced as a whole.
        Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 4, data)
#End Region
    End Function

    Shared Function GetProbePoints(ByRef points As tProbePoint()) As Integer
        ' Only traces the array and returns 0; no probe points are produced.
        Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 5, points)
        Return 0
    End Function

    Shared Function SendMoves(ByRef moves As tMovePoint()) As Integer
        ' Moves are traced and accepted with result 0; nothing is executed.
        Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 6, moves)
        Return 0
    End Function

    Shared Function GetGatheredData(ByRef samples As Double()) As Integer
        ' No samples are gathered; the array is only traced.
        Trace.TraceData(source, version, TraceEventType.Verbose, baseId + 7, samples)
        Return 0
    End Function

    Shared Sub ErrToString(ByVal code As Integer, ByRef msg As Byte())
        ' Same message for every code.
        msg = Encoding.ASCII.GetBytes("Command not allowed in Off-Line Mode")
    End Sub

    ''' <summary>
    ''' Traces only on a change from connected to disconnected. The tables and variable values
    ''' survive until a later Open rebuilds them.
    ''' </summary>
    Shared Function Close()
        If _IsConnected Then
            _IsConnected = False
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 8, "Close ClientOffLine device")
        End If
        Return 0
    End Function
#End Region

#Region "Code"

    ''' <summary>
    ''' source and version identify this assembly in every trace call. baseId is added to each event
    ''' id, which uses offsets 2 to 11 in this class.
    ''' </summary>
    Public Shared source As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    Public Shared baseId As Integer = 0
    Private Shared _IsConnected As Boolean = False
    ''' <summary>
    ''' Stores the PLC state between GetResponse calls; GetResponse works on a local copy and writes
    ''' it back at the end.
    ''' </summary>
    Private Shared _plc_state As PLCstates = PLCstates.CLOSED
    ''' <summary>
    ''' ACK ends each reply, and BEL marks an error reply; ProcessError checks only its first
    ''' character.
    ''' </summary>
    Private Const ACK As Char = Chr(6)
    Private Const CR As Char = ControlChars.Cr
    Private Const BEL As Char = Chr(7)
    ''' <summary>
    ''' The type and option in use at the last table rebuild; Open compares them to decide whether
    ''' to reload.
    ''' </summary>
    Private Shared _controller_type As Controller_Types
    Private Shared _controller_model As Controller_Opts

    ''' <summary>
    ''' Maps upper-case command names to reply text. A reply containing "ARG:" means arguments must
    ''' follow.
    ''' </summary>
    Private Shared _commands As Collections.ObservableDictionary(Of String, String)
    ''' <summary>
    ''' Variable values kept as text, filled from the tables in Open. Lookups try this dictionary
    ''' first.
    ''' </summary>
    Private Shared _variables As Collections.ObservableDictionary(Of String, String)
    ''' <summary>
    ''' I, P, Q and M variables held as doubles and created at zero, used when _variables lacks a
    ''' name.
    ''' </summary>
    Private Shared _variables_temp As Collections.ObservableDictionary(Of String, Double)
    ''' <summary>
    ''' Maps an upper-case command to a replacement command name, applied once before the _commands
    ''' lookup.
    ''' </summary>
    Private Shared _command_prefixes As Collections.ObservableDictionary(Of String, String)
#End Region

#Region "Enums"
    ''' <summary>
    ''' One state per token kind. The singular and plural pairs separate single variables from ".."
    ''' ranges.
    ''' </summary>
    Private Enum ParserStates
        START_NEW_COMMAND
        VARIABLE
        VARIABLES
        VARIABLE_DEFINITION
        VARIABLE_DEFINITIONS
        ASSIGNMENT
        ASSIGNMENTS
        COORDINATE_SYSTEM
        MOTOR
        COMMAND
        COMMAND_ARG
        COMMAND_PROGRAM
        COMMENT
    End Enum

    ''' <summary>
    ''' CLOSED moves to OPEN_COMMAND after "OPEN", then to OPEN_PLC if the next command is PLC, PLCC
    ''' or PROGRAM. It returns to CLOSED on "CLOSE", or on any other command right after OPEN.
    ''' </summary>
    Private Enum PLCstates
        CLOSED
        OPEN_COMMAND
        OPEN_PLC
    End Enum

#End Region

#Region "Private Functions Members"
    ''' <summary>
    ''' True only for a non-empty reply starting with BEL. Nothing compares equal to "" and gives
    ''' False.
    ''' </summary>
    Private Shared Function ProcessError(ByVal e As String) As Boolean
        If e <> "" Then
            If e(0) = BEL Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resolves a command name in this order: prefix alias, command table, built-in control
    ''' characters, then "#" or "&amp;" prefixes. Anything left unresolved becomes BEL ERR003. It
    ''' updates the PLC state and sets cmd ByRef to "ARG:" or "" for GetResponse's next state.
    ''' </summary>
    Private Shared Function ProcessCommand(ByRef cmd As String, ByRef plc_state As PLCstates) As String
        Dim prefix_cmd As String
        Dim sub_cmd As String = "ERROR"
        ' An alias replaces cmd itself, so the PLC checks below see the replacement name.
        If _command_prefixes.ContainsKey(UCase(cmd)) Then
            cmd = _command_prefixes(UCase(cmd))
        End If
        If _commands.ContainsKey(UCase(cmd)) Then
            sub_cmd = _commands(UCase(cmd))
        Else
            Select Case UCase(cmd)
                ' Control characters not in the table get fixed replies: empty for most, and eight
                ' zeros plus CR for CTRL-F, CTRL-P and CTRL-V.
                Case Chr(1) 'CTRL-A
                    sub_cmd = ""
                Case Chr(4) 'CTRL-D
                    sub_cmd = ""
                Case Chr(5) 'CTRL-E
                    sub_cmd = ""
                Case Chr(6) 'CTRL-F
                    sub_cmd = "0 0 0 0 0 0 0 0" & CR ' used to ID the controller
                Case Chr(11) 'CTRL-K
                    sub_cmd = ""
                Case CR
                    sub_cmd = sub_cmd & CR
                Case Chr(16) 'CTRL-P
                    sub_cmd = "0 0 0 0 0 0 0 0" & CR
                Case Chr(22) 'CTRL-V
                    sub_cmd = "0 0 0 0 0 0 0 0" & CR
                Case Else
                    ' "#12J" strips "#12" and recurses on "J", returning that command's reply. A
                    ' bare "#12" gives an empty reply.
                    If (cmd <> "") AndAlso (cmd(0) = "#") Then
                        prefix_cmd = cmd(0) '# CAN BE FOLLOWED BY VARIOUS NUMBERS IN WHICH CASE WE NEED TO COLLAPSE IT INTO A SINGLE #
                        cmd = cmd.Remove(0, 1)
                        While cmd.Length > 0
                            If Char.IsNumber(cmd(0)) Then
                                prefix_cmd = prefix_cmd + cmd(0)
                                cmd = cmd.Remove(0, 1)
                            Else
                                Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 9, "ClientOffLine ProcessCommand(" & prefix_cmd.Replace(vbCr, "<CR>") & ") = (" & sub_cmd.Replace(vbCr, "<CR>") & ")")
                                Return ProcessCommand(cmd, plc_state)
                            End If
                        End While
                        sub_cmd = ""
                    ElseIf cmd <> "" AndAlso cmd(0) = "&" Then
                        prefix_cmd = cmd(0) '& CAN BE FOLLOWED BY VARIOUS NUMBERS IN WHICH CASE WE NEED TO COLLAPSE IT INTO A SINGLE &
                        cmd = cmd.Remove(0, 1)
                        While cmd.Length > 0
                            If Char.IsNumber(cmd(0)) Then
                                prefix_cmd = prefix_cmd + cmd(0)
                                cmd = cmd.Remove(0, 1)
                            Else
                                Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 9, "ClientOffLine ProcessCommand(" & prefix_cmd.Replace(vbCr, "<CR>") & ") = (" & sub_cmd.Replace(vbCr, "<CR>") & ")")
                                Return ProcessCommand(cmd, plc_state)
                            End If
                        End While
                        sub_cmd = ""
                    End If
            End Select
        End If
        ' Unknown commands answer BEL, then ERR003, then CR, which GetResponse treats as an error.
        If sub_cmd = "ERROR" Then
            sub_cmd = Chr(7) & "ERR003" & CR
        End If

        ' Runs even after an error reply, so an unknown "OPEN" still moves to OPEN_COMMAND.
        Select Case plc_state
            Case PLCstates.CLOSED
                If UCase(cmd) = "OPEN" Then
                    plc_state = PLCstates.OPEN_COMMAND
                End If
            Case PLCstates.OPEN_COMMAND
                Select Case UCase(cmd)
                    Case "PLC", "PLCC", "PROGRAM"
                        plc_state = PLCstates.OPEN_PLC
                    Case Else
                        plc_state = PLCstates.CLOSED
                End Select
            Case PLCstates.OPEN_PLC
                If UCase(cmd) = "CLOSE" Then
                    plc_state = PLCstates.CLOSED
                End If
                ' Applies to every line while a PLC is open, including the CLOSE line itself, so
                ' program text never produces output.
                sub_cmd = "" 'Remove any response from buffer when PLC is open
            Case Else
                plc_state = PLCstates.CLOSED
        End Select

        ' The "ARG:" marker is removed from the reply and handed back through cmd so GetResponse
        ' switches to COMMAND_ARG.
        If sub_cmd.Contains("ARG:") Then
            'if arguments are expected, the ARG marker is removed from the response and passed on in the command for the next stage in the pipeline
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 9, "ClientOffLine ProcessCommand(" & cmd.Replace(vbCr, "<CR>") & ") = (" & sub_cmd.Replace(vbCr, "<CR>") & ")")
            cmd = "ARG:"
            sub_cmd = sub_cmd.Replace("ARG:", "")
        Else
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 9, "ClientOffLine ProcessCommand(" & cmd.Replace(vbCr, "<CR>") & ") = (" & sub_cmd.Replace(vbCr, "<CR>") & ")")
            cmd = ""
        End If
        Return sub_cmd
    End Function

    ''' <summary>
    ''' Keeps only the text after the last colon, upper-cased for the trace. It always clears cmd
    ''' and returns Nothing.
    ''' </summary>
    Private Shared Function ProcessCommandArg(ByRef cmd As String) As String
        Dim processed_cmd As String = Nothing
        Dim sub_cmd As String
        Dim s_s() As String = Split(cmd, ":")
        sub_cmd = UCase(s_s(s_s.Length - 1))
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 9, "ClientOffLine ProcessCommandArg(" & sub_cmd.Replace(vbCr, "<CR>") & ") = ()")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' Feeds the P1064 query, which answers 0, 1 and so on up to 32766, then wraps to 0. It is
    ''' never reset, not even by Open.
    ''' </summary>
    Private Shared _runing_counter As Integer
    Private Shared Function ProcessQuery(ByRef cmd As String) As String
        Dim processed_cmd As String
        Select Case UCase(cmd)
            Case "P1064"
                processed_cmd = _runing_counter & vbCr
                _runing_counter = (_runing_counter + 1) Mod 32767
            ' Always answers 0.
            Case "M949"
                processed_cmd = "0" & CR
            Case Else
                ' _variables is checked before _variables_temp, so a table value overrides the
                ' zero default of the same name.
                If _variables.ContainsKey(UCase(cmd)) Then
                    processed_cmd = _variables(UCase(cmd)) & vbCr
                ElseIf _variables_temp.ContainsKey(UCase(cmd)) Then
                    processed_cmd = DoubleToString(_variables_temp(UCase(cmd))) & vbCr
                Else
                    ' An unknown name throws instead of answering BEL, so the exception leaves
                    ' GetResponse and WriteBuffer.
                    Throw New Exception(Controller.baseId, "Illegal parameter", "ProcessQuery(" & cmd & ")")
                End If
        End Select
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessQuery(" & cmd & ") = (" & processed_cmd.Replace(vbCr, "<CR>") & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' Splits on ".." and takes the first character as the letter. "P1..3" gives P, 1 and 3, and
    ''' queries P1, P2 and P3 in turn. A low above high gives an empty reply. Malformed text such as
    ''' "P1...3" fails Integer.Parse and returns Nothing after a trace.
    ''' </summary>
    Private Shared Function ProcessQueries(ByRef cmd As String) As String
        Dim buff As String
        Dim processed_cmd As String
        Dim s_s As String()
        Dim variable_type As String
        Dim variable_limit_low As Integer
        Dim variable_limit_high As Integer
        Try
            s_s = Split(cmd, "..")
            variable_type = s_s(0).Substring(0, 1)
            s_s(0) = s_s(0).Remove(0, 1)
            variable_limit_low = Integer.Parse(s_s(0))
            variable_limit_high = Integer.Parse(s_s(1))
        Catch ex As System.Exception
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 11, "ClientOffLine ProcessQueries(" & cmd & ") Exception: " & ex.Message)
            Return Nothing
        End Try
        processed_cmd = ""
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessQueries(" & cmd & ")")
        For index As Integer = variable_limit_low To variable_limit_high
            buff = variable_type + index.ToString
            processed_cmd = processed_cmd + ProcessQuery(buff)
        Next
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessQueries = (" & processed_cmd.Replace(vbCr, "<CR>") & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' "P1=5" stores the text "5" when P1 is in _variables, or the converted double 5 in
    ''' _variables_temp. The method returns Nothing, so an assignment adds no reply. Missing value
    ''' text (for example "P1=") throws inside Split indexing only if there is no '='.
    ''' </summary>
    Private Shared Function ProcessAssignment(ByRef cmd As String) As String
        Dim processed_cmd As String
        Dim s_s() As String = Split(cmd, "=")
        If _variables.ContainsKey(UCase(s_s(0))) Then
            _variables(UCase(s_s(0))) = s_s(1)
        ElseIf _variables_temp.ContainsKey(UCase(s_s(0))) Then
            _variables_temp(UCase(s_s(0))) = StringToDouble(s_s(1))
        Else
            Throw New Exception(Controller.baseId, "Illegal parameter", "ProcessAssignment(" & cmd & ")")
        End If
        processed_cmd = Nothing
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessAssignment(" & cmd & ") = (" & processed_cmd & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' The value is taken after '=' and then the range is split. "P1..3=5" becomes P1=5, P2=5 and
    ''' P3=5, each through ProcessAssignment.
    ''' </summary>
    Private Shared Function ProcessAssignments(ByRef cmd As String) As String
        Dim buff As String
        Dim processed_cmd As String
        Dim s_s As String()
        Dim value As String
        Dim variable_type As String
        Dim variable_limit_low As Integer
        Dim variable_limit_high As Integer
        Try
            s_s = Split(cmd, "=")
            value = s_s(1)
            s_s = Split(s_s(0), "..")
            variable_type = s_s(0).Substring(0, 1)
            s_s(0) = s_s(0).Remove(0, 1)
            variable_limit_low = Integer.Parse(s_s(0))
            variable_limit_high = Integer.Parse(s_s(1))
        Catch ex As System.Exception
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 11, "ClientOffLine ProcessAssignments(" & cmd & ") Exception: " & ex.Message)
            Return Nothing
        End Try
        processed_cmd = Nothing
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessAssignments(" & cmd & ")")
        For index As Integer = variable_limit_low To variable_limit_high
            buff = variable_type & index.ToString & "=" & value
            processed_cmd = processed_cmd + ProcessAssignment(buff)
        Next
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessAssignments = (" & processed_cmd & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' Changes no table and returns Nothing, so a definition produces no reply.
    ''' </summary>
    Private Shared Function ProcessDefinition(ByRef cmd As String) As String
        Dim processed_cmd As String
        Dim s_s() As String = Split(cmd, "->")
        processed_cmd = Nothing
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessDefinition(" & cmd & ") = (" & processed_cmd & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' "M1..3-&gt;X" is expanded into M1-&gt;X, M2-&gt;X and M3-&gt;X, each sent to
    ''' ProcessDefinition.
    ''' </summary>
    Private Shared Function ProcessDefinitions(ByRef cmd As String) As String
        Dim buff As String
        Dim processed_cmd As String
        Dim s_s As String()
        Dim value As String
        Dim variable_type As String
        Dim variable_limit_low As Integer
        Dim variable_limit_high As Integer
        Try
            s_s = Split(cmd, "->")
            value = s_s(1)
            s_s = Split(s_s(0), "..")
            variable_type = s_s(0).Substring(0, 1)
            s_s(0) = s_s(0).Remove(0, 1)
            variable_limit_low = Integer.Parse(s_s(0))
            variable_limit_high = Integer.Parse(s_s(1))
        Catch ex As System.Exception
            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 11, "ClientOffLine ProcessDefinitions(" & cmd & ") Exception: " & ex.Message)
            Return Nothing
        End Try
        processed_cmd = Nothing
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessDefinitions(" & cmd & ")")
        For index As Integer = variable_limit_low To variable_limit_high
            buff = variable_type & index.ToString & "->" & value
            processed_cmd = processed_cmd + ProcessDefinition(buff)
        Next
        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId + 10, "ClientOffLine ProcessDefinitions = (" & processed_cmd & ")")
        cmd = ""
        Return processed_cmd
    End Function

    ''' <summary>
    ''' Adds zero-valued keys from 0 up to each inclusive limit per letter, leaving existing keys
    ''' unchanged.
    ''' </summary>
    Private Shared Sub AddVariables(ByRef variables As Collections.ObservableDictionary(Of String, Double), ByVal i_max As Integer, ByVal p_max As Integer, ByVal q_max As Integer, ByVal m_max As Integer)
#Region "Code"
        For index As Integer = 0 To i_max
            Dim key As String = "I" & index
            If Not variables.ContainsKey(key) Then
                variables.Add(key, 0R)
            End If
        Next

        For index As Integer = 0 To p_max
            Dim key As String = "P" & index
            If Not variables.ContainsKey(key) Then
                variables.Add(key, 0R)
            End If
        Next

        For index As Integer = 0 To q_max
            Dim key As String = "Q" & index
            If Not variables.ContainsKey(key) Then
                variables.Add(key, 0R)
            End If
        Next

        For index As Integer = 0 To m_max
            Dim key As String = "M" & index
            If Not variables.ContainsKey(key) Then
                variables.Add(key, 0R)
            End If
        Next
#End Region
    End Sub

#End Region

#Region "Other functions"
    ''' <summary>
    ''' Converting through Decimal prints the shortest decimal form, such as 1.5 as "1.5" and 5 as
    ''' "5", with '.' under invariant culture. CDec throws OverflowException outside Decimal's
    ''' range.
    ''' </summary>
    Public Shared Function DoubleToString(d As Double) As String
        Return CDec(d).ToString("G", NumberFormatInfo.InvariantInfo)
    End Function

    ''' <summary>
    ''' "$1F" is read as hex and gives 31; every '$' is removed first. Empty text gives 0, and
    ''' anything else is parsed with invariant culture, so "1.5" gives 1.5.
    ''' </summary>
    Public Shared Function StringToDouble(s As String) As Double
#Region "Code"
        If s.StartsWith("$") Then
            s = s.Replace("$", "")
            Return Convert.ToInt64(s, 16)
        ElseIf s = "" Then
            Return 0
        Else
            Return Double.Parse(s, NumberFormatInfo.InvariantInfo)
        End If
#End Region
    End Function
#End Region
End Class
End Namespace
