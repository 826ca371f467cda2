' Provides a service window for twenty LED channels, where checkboxes enable channels, numeric
' boxes set each channel's desired brightness and maximum current, and four advanced-user boxes
' set limits for channel groups. The constructor builds the checkboxes and then attaches the
' change handlers. Each handler either writes the edit into TalkCmc.LEDs or sends a parameter
' through TalkCmc.Controller, and turns the box red above a fixed threshold. UpdateLEDValues pulls
' the values back into the boxes when the form loads and on every dispatch call, and the
' communication-opened handler shows or hides the toolbar entries for the detected board. A
' separate group of shared helpers reads a section of an INI file into name/value pairs and fills
' PRODUCT_NAME from it.
Imports Vallerix.Cmm.Support.Toolbox.LEDs.ServiceSettings

Public Class LEDsSettings
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

#Region "Constructor"
    ''' <summary>
    ''' InitializeComponent must run first so that the designer controls used below exist. The
    ''' NumericUpDown limits are set before AddHandlers, so any clamping of Value while Minimum or
    ''' Maximum change cannot reach a handler and send a parameter.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Init Toolbox Bar Picture
        tsb.Image = My.Resources.Resources.LEDsSettings
        tsb.ImageTransparentColor = Color.Silver
        tsb.Name = "tsbLEDsSettings"
        tsb.Size = New System.Drawing.Size(23, 22)
        ' Service_Name is overridden below to return "LED Channels", so the button tooltip and
        ' both menu entries show that text.
        tsb.ToolTipText = Service_Name

        ' Init Toolbar Menu
        tsmi.Image = My.Resources.Resources.LEDsSettings
        tsmi.ImageTransparentColor = Color.Silver
        tsmi.Name = "tsmiLEDsSettings"
        tsmi.Size = New System.Drawing.Size(157, 22)
        tsmi.Text = Service_Name
        tsmiSettings.Name = "tsmiSettingsLEDsSettings"
        tsmiSettings.Size = New System.Drawing.Size(150, 22)
        tsmiSettings.Text = Service_Name & " ..."

        Dim ii As Integer
        ' Builds the twenty channel checkboxes in code rather than in the designer, and adds each
        ' one to gbSettings so it is displayed and disposed with the group box.
        For ii = 0 To 19
            cbLED(ii) = New System.Windows.Forms.CheckBox
            gbSettings.Controls.Add(cbLED(ii))

            cbLED(ii).AutoSize = True
            cbLED(ii).CheckAlign = System.Drawing.ContentAlignment.MiddleRight
            ' The checkboxes are stacked 23 pixels apart. With deltax 0 and deltay 1, ii = 0 is
            ' placed at (6, 53) and ii = 19 at (6, 490).
            cbLED(ii).Location = New System.Drawing.Point(6 + deltax, 52 + deltay + 23 * ii)
            ' D2 pads the channel number to two digits, so ii = 0 gives "cbLED01" and ii = 19
            ' gives "cbLED20".
            cbLED(ii).Name = "cbLED" & (ii + 1).ToString("D2")
            cbLED(ii).Size = New System.Drawing.Size(104, 17)
            cbLED(ii).TabIndex = 0
            cbLED(ii).TabStop = False
            ' The Tag holds the one-based channel number 1 to 20. LEDChannels_CheckedChanged uses
            ' it as the key into TalkCmc.LEDs, which matches the indices that UpdateLEDValues
            ' reads.
            cbLED(ii).Tag = ii + 1
            cbLED(ii).Text = "LED Channel " & (ii + 1).ToString("D2")
            cbLED(ii).TextAlign = System.Drawing.ContentAlignment.MiddleRight
            cbLED(ii).UseVisualStyleBackColor = True
        Next

        ' Sets the limits for the max. LED board current value
        nudCh1_2.Minimum = 0
        nudCh1_2.Maximum = 10000
        nudCh1_2.Increment = 1
        nudCh3_10.Minimum = 0
        nudCh3_10.Maximum = 10000
        nudCh3_10.Increment = 1
        nudCh11_12.Minimum = 0
        nudCh11_12.Maximum = 10000
        nudCh11_12.Increment = 1
        nudCh13_20.Minimum = 0
        nudCh13_20.Maximum = 10000
        nudCh13_20.Increment = 1

        'Add handlers
        Me.AddHandlers()

    End Sub

#End Region
#Region "private member"

    ''' <summary>
    ''' The array holds twenty checkboxes, indices 0 to 19. Index ii belongs to channel ii + 1.
    ''' </summary>
    Private cbLED(19) As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' These offsets shift every checkbox position in the constructor. Field initializers run
    ''' before the constructor body, so the values are already set when the loop reads them.
    ''' </summary>
    Private deltax As Integer = 0
    Private deltay As Integer = 1

#End Region
#Region "init config"

    ''' <summary>
    ''' GetProductName joins this file name to the application directory to build the path it reads.
    ''' </summary>
    Public Const CONFIG_FILE_NAME As String = "Vallerix.Cmm.Support.Config.ini"

    ''' <summary>
    ''' The field keeps "none" when the file or section is missing or has no PRODUCT_NAME key. An
    ''' empty section makes GetIniValues return only blank names, so nothing matches.
    ''' </summary>
    Public PRODUCT_NAME As String = "none"

    ''' <summary>
    ''' Holds one line of an INI section. For a line without "=", both Name and Value hold the whole
    ''' line.
    ''' </summary>
    Public Structure INIDatas
        Dim Name As String
        Dim Value As String
    End Structure

    ''' <summary>
    ''' Binds the ANSI GetPrivateProfileSectionA export of kernel32. It is reached only through the
    ''' GetPrivateProfileSection wrapper below.
    ''' </summary>
    Public Declare Function GetPrivateProfileSectionLib Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Fills Data with the section's entries and puts any "desc" entry into desc instead of Data.
    ''' All arguments are ByRef, but only Data and desc are assigned.
    ''' </summary>
    Public Shared Sub GetIniValues(ByRef Data() As INIDatas, ByRef section As String, ByRef file As String, ByRef desc As String)

        ' The buffer is pre-filled with null characters. A return value of its size less 2 means
        ' the section did not fit, so the buffer is doubled.
        Dim bufSize As Integer = 1000
        Dim ini_content As String = New String(Chr(0), bufSize)
        Do While GetPrivateProfileSection(section, ini_content, bufSize, file) >= bufSize - 2
            bufSize = bufSize * 2
            ini_content = New String(Chr(0), bufSize)
        Loop
        ' The returned block is a series of lines, each ending in a null, with a double null at
        ' the end. Cutting at the first double null turns "A=1\0B=2\0\0..." into "A=1\0B=2".
        ini_content = Strings.Left(ini_content, InStr(1, ini_content, Chr(0) & Chr(0)) - 1)

        ' An empty section, for example a missing file or section, leaves a two-element array of
        ' blank entries and returns before any parsing.
        If ini_content = "" Then
            ReDim Data(1)
            Data(0).Name = ""
            Data(1).Value = ""
            Return
        End If
        Dim i As Integer, n As Integer, datajunk() As String, dataname As String
        ' Splitting on the remaining nulls gives one array element per line, so "A=1\0B=2" yields
        ' "A=1" and "B=2".
        datajunk = Split(ini_content, Chr(0))

        ' Data starts with one slot per line. n counts the slots filled so far, which keeps
        ' entries packed at the front even when a desc line is skipped.
        ReDim Data(UBound(datajunk))
        n = 0
        For i = 0 To UBound(datajunk)
            If InStr(1, datajunk(i), "=") <> 0 Then
                ' The name ends at the first "=", and the value is the rest of the line with
                ' all double quotes removed. For example, K="a=b" gives name K and value a=b.
                dataname = Strings.Left(datajunk(i), InStr(1, datajunk(i), "=") - 1)
                Dim datavalue As String = Mid(datajunk(i), InStr(1, datajunk(i), "=") + 1).Replace("""", "")
                If dataname = "desc" Then
                    desc = datavalue
                    ' The desc line is not stored in Data, so one slot is dropped from the end.
                    ' Three lines with one desc among them leave two entries.
                    ReDim Preserve Data(UBound(Data) - 1)
                Else
                    Data(n).Name = dataname
                    Data(n).Value = datavalue
                    n = n + 1
                End If
            Else
                ' A line without "=" is kept rather than discarded, and its whole text goes into
                ' both fields.
                Data(n).Name = datajunk(i)
                Data(n).Value = datajunk(i)
                n = n + 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Forwards all four arguments unchanged to the kernel32 declaration. GetIniValues calls the
    ''' API through this method.
    ''' </summary>
    Public Shared Function GetPrivateProfileSection(ByVal lpAppName As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Return GetPrivateProfileSectionLib(lpAppName, lpReturnedString, nSize, lpFileName)
    End Function

#End Region
#Region "interface"


    ''' <summary>
    ''' Reads PRODUCT_NAME from the "Vallerix.Cmm.Support" section of the INI file in the application
    ''' directory. If the key appears twice, the later one wins.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
            Public Sub GetProductName()
        Dim Datas() As INIDatas = Nothing
        Dim desc As String = Nothing
        Dim i As Integer

        ' Any desc entry is read into a local here and then ignored. Only the PRODUCT_NAME entry
        ' is used.
        GetIniValues(Datas, "Vallerix.Cmm.Support", My.Application.Info.DirectoryPath & "\" & CONFIG_FILE_NAME, desc)

        For i = 0 To UBound(Datas)
            Select Case Datas(i).Name
                Case "PRODUCT_NAME"
                    PRODUCT_NAME = Datas(i).Value
            End Select
        Next
    End Sub

#End Region

#Region "LED Channels"

#Region "Events"

    ''' <summary>
    ''' Runs on each opening of communication. The toolbar button and both menu items are shown only
    ''' when sender reports the board and TalkCmc is not in the WPC family. Otherwise the form is
    ''' also hidden, so an open window closes along with its entries.
    ''' </summary>
    Private Sub Controller_CommunicationOpened(ByVal sender As Driver.Devices.Cmc, ByVal e As Vallerix.Services.CommunicationOpenedEventArgs)
        If sender.AVBoardDetected And (Not TalkCmc.IsWPCFamily) Then
            tsb.Visible = True
            tsmi.Visible = True
            tsmiSettings.Visible = True
        Else
            Me.Hide()
            tsb.Visible = False
            tsmi.Visible = False
            tsmiSettings.Visible = False
        End If

    End Sub

    Private Sub Controller_CommunicationClosed(ByVal sender As Driver.Devices.Cmc, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' The group limit is sent as "P1821=&lt;value&gt;" only when the value lies between 0 and
    ''' 2000. The red colour applies above 1000 whether or not the value was sent. For example, 800
    ''' is sent and shown black, 1500 is sent and shown red, and 2500 is not sent but is shown red.
    ''' </summary>
    Private Sub LEDChannels_MaxValueChange_1_2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim max_value_1_2 As NumericUpDown = sender
        Dim currentAmount As Double = Convert.ToDouble(max_value_1_2.Value)

        If ((currentAmount >= 0) And (currentAmount <= 2000)) Then
            TalkCmc.Controller.Send("P1821=" & max_value_1_2.Value.ToString)
        End If

        If currentAmount > 1000 Then
            max_value_1_2.ForeColor = Color.Red
        Else
            max_value_1_2.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Works like the 1–2 handler but with a sending range of 0 to 300 and a red threshold of 160.
    ''' For example, 100 is sent as "P1822=100" in black, 250 is sent in red, and 400 is not sent
    ''' but is shown red.
    ''' </summary>
    Private Sub LEDChannels_MaxValueChange_3_10(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim max_value_3_10 As NumericUpDown = sender
        Dim currentAmount As Double = Convert.ToDouble(max_value_3_10.Value)

        If ((currentAmount >= 0) And (currentAmount <= 300)) Then
            TalkCmc.Controller.Send("P1822=" & max_value_3_10.Value.ToString)
        End If

        If currentAmount > 160 Then
            max_value_3_10.ForeColor = Color.Red
        Else
            max_value_3_10.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Uses the same bounds as the 1–2 handler, sending up to 2000 and turning red above 1000, but
    ''' writes parameter P1823.
    ''' </summary>
    Private Sub LEDChannels_MaxValueChange_11_12(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim max_value_11_12 As NumericUpDown = sender
        Dim currentAmount As Double = Convert.ToDouble(max_value_11_12.Value)

        If ((currentAmount >= 0) And (currentAmount <= 2000)) Then
            TalkCmc.Controller.Send("P1823=" & max_value_11_12.Value.ToString)
        End If

        If currentAmount > 1000 Then
            max_value_11_12.ForeColor = Color.Red
        Else
            max_value_11_12.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Uses the same bounds as the 3–10 handler, sending up to 300 and turning red above 160, but
    ''' writes parameter P1824.
    ''' </summary>
    Private Sub LEDChannels_MaxValueChange_13_20(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim max_value_13_20 As NumericUpDown = sender
        Dim currentAmount As Double = Convert.ToDouble(max_value_13_20.Value)

        If ((currentAmount >= 0) And (currentAmount <= 300)) Then
            TalkCmc.Controller.Send("P1824=" & max_value_13_20.Value.ToString)
        End If

        If currentAmount > 160 Then
            max_value_13_20.ForeColor = Color.Red
        Else
            max_value_13_20.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Every channel checkbox shares this handler. The Tag set in the constructor selects the
    ''' TalkCmc.LEDs entry whose Enable follows the check state.
    ''' </summary>
    Private Sub LEDChannels_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim checkbox As CheckBox = eventSender
        TalkCmc.LEDs(checkbox.Tag).Enable = checkbox.Checked
    End Sub

    ''' <summary>
    ''' All twenty brightness boxes share this handler, and each box's Tag selects its TalkCmc.LEDs
    ''' entry. Values above 1 are stored but shown red, so 0.5 is black and 1.5 is red.
    ''' </summary>
    Private Sub LEDChannels_ValueChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim numericBox As NumericUpDown = eventSender
        Dim currentAmount As Double = Convert.ToDouble(numericBox.Value)

        If currentAmount >= 0 Then 'check input value
            TalkCmc.LEDs(numericBox.Tag).desBrightness = currentAmount
            If currentAmount > 1 Then
                numericBox.ForeColor = Color.Red
            Else
                numericBox.ForeColor = Color.Black
            End If
        End If

        ' This writes back the value just read. Because the value is unchanged, NumericUpDown does
        ' not raise ValueChanged again, so the handler does not recurse.
        numericBox.Value = CDec(currentAmount)
    End Sub

    ''' <summary>
    ''' All twenty current boxes share this handler. It stores the value as the channel's maxCurrent
    ''' and shows anything above 1000 in red, so 900 is black and 1200 is red.
    ''' </summary>
    Private Sub LEDCurrent_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim numericBox As NumericUpDown = eventSender
        Dim currentAmount As Double = Convert.ToDouble(numericBox.Value)

        If currentAmount >= 0 Then 'check input value
            TalkCmc.LEDs(numericBox.Tag).maxCurrent = currentAmount
            If currentAmount > 1000 Then
                numericBox.ForeColor = Color.Red
            Else
                numericBox.ForeColor = Color.Black
            End If
        End If

        numericBox.Value = CDec(currentAmount)
    End Sub


    ''' <summary>
    ''' Attaches every change handler once, from the constructor. The value boxes are wired by name,
    ''' while the checkboxes are wired through the cbLED array.
    ''' </summary>
    Private Sub AddHandlers()
        Dim ii As Integer
        For ii = 0 To 19 'add checkbox handlers
            AddHandler cbLED(ii).CheckedChanged, AddressOf LEDChannels_CheckedChanged
        Next

        'add numUpDown handlers
        AddHandler nudLED01.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED02.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED03.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED04.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED05.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED06.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED07.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED08.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED09.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED10.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED11.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED12.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED13.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED14.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED15.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED16.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED17.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED18.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED19.ValueChanged, AddressOf LEDChannels_ValueChange
        AddHandler nudLED20.ValueChanged, AddressOf LEDChannels_ValueChange

        AddHandler nudCurrent01.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent02.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent03.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent04.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent05.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent06.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent07.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent08.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent09.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent10.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent11.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent12.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent13.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent14.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent15.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent16.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent17.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent18.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent19.ValueChanged, AddressOf LEDCurrent_ValueChanged
        AddHandler nudCurrent20.ValueChanged, AddressOf LEDCurrent_ValueChanged

        'add numUpDown handelers
        AddHandler nudCh1_2.ValueChanged, AddressOf LEDChannels_MaxValueChange_1_2
        AddHandler nudCh3_10.ValueChanged, AddressOf LEDChannels_MaxValueChange_3_10
        AddHandler nudCh11_12.ValueChanged, AddressOf LEDChannels_MaxValueChange_11_12
        AddHandler nudCh13_20.ValueChanged, AddressOf LEDChannels_MaxValueChange_13_20

    End Sub

    ''' <summary>
    ''' Detaches exactly the delegates that AddHandlers attaches. Each RemoveHandler has to name the
    ''' same method as its AddHandler for the pair to match.
    ''' </summary>
    Private Sub RemoveHandlers()
        Dim ii As Integer
        For ii = 0 To 19 'remove checkbox handlers
            RemoveHandler cbLED(ii).CheckedChanged, AddressOf LEDChannels_CheckedChanged
        Next

        'remove numUpDown handlers
        RemoveHandler nudLED01.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED02.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED03.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED04.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED05.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED06.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED07.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED08.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED09.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED10.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED11.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED12.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED13.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED14.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED15.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED16.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED17.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED18.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED19.ValueChanged, AddressOf LEDChannels_ValueChange
        RemoveHandler nudLED20.ValueChanged, AddressOf LEDChannels_ValueChange

        RemoveHandler nudCurrent01.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent02.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent03.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent04.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent05.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent06.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent07.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent08.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent09.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent10.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent11.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent12.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent13.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent14.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent15.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent16.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent17.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent18.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent19.ValueChanged, AddressOf LEDCurrent_ValueChanged
        RemoveHandler nudCurrent20.ValueChanged, AddressOf LEDCurrent_ValueChanged

        ' remove numUpDown handelers
        RemoveHandler nudCh1_2.ValueChanged, AddressOf LEDChannels_MaxValueChange_1_2
        RemoveHandler nudCh3_10.ValueChanged, AddressOf LEDChannels_MaxValueChange_3_10
        RemoveHandler nudCh11_12.ValueChanged, AddressOf LEDChannels_MaxValueChange_11_12
        RemoveHandler nudCh13_20.ValueChanged, AddressOf LEDChannels_MaxValueChange_13_20

    End Sub

    ''' <summary>
    ''' The handlers stay attached during this refresh, so each assignment that changes a value
    ''' raises ValueChanged. The stored value is then written back to TalkCmc.LEDs, and the four
    ''' group boxes resend their P182x parameter. Any value outside a box's Minimum to Maximum range
    ''' raises ArgumentOutOfRangeException, which means the four query results must fall between 0
    ''' and 10000.
    ''' </summary>
    Private Sub UpdateLEDValues()
        nudLED01.Value = CDec(TalkCmc.LEDs(1).desBrightness)
        nudLED02.Value = CDec(TalkCmc.LEDs(2).desBrightness)
        nudLED03.Value = CDec(TalkCmc.LEDs(3).desBrightness)
        nudLED04.Value = CDec(TalkCmc.LEDs(4).desBrightness)
        nudLED05.Value = CDec(TalkCmc.LEDs(5).desBrightness)
        nudLED06.Value = CDec(TalkCmc.LEDs(6).desBrightness)
        nudLED07.Value = CDec(TalkCmc.LEDs(7).desBrightness)
        nudLED08.Value = CDec(TalkCmc.LEDs(8).desBrightness)
        nudLED09.Value = CDec(TalkCmc.LEDs(9).desBrightness)
        nudLED10.Value = CDec(TalkCmc.LEDs(10).desBrightness)
        nudLED11.Value = CDec(TalkCmc.LEDs(11).desBrightness)
        nudLED12.Value = CDec(TalkCmc.LEDs(12).desBrightness)
        nudLED13.Value = CDec(TalkCmc.LEDs(13).desBrightness)
        nudLED14.Value = CDec(TalkCmc.LEDs(14).desBrightness)
        nudLED15.Value = CDec(TalkCmc.LEDs(15).desBrightness)
        nudLED16.Value = CDec(TalkCmc.LEDs(16).desBrightness)
        nudLED17.Value = CDec(TalkCmc.LEDs(17).desBrightness)
        nudLED18.Value = CDec(TalkCmc.LEDs(18).desBrightness)
        nudLED19.Value = CDec(TalkCmc.LEDs(19).desBrightness)
        nudLED20.Value = CDec(TalkCmc.LEDs(20).desBrightness)

        nudCurrent01.Value = CDec(TalkCmc.LEDs(1).maxCurrent)
        nudCurrent02.Value = CDec(TalkCmc.LEDs(2).maxCurrent)
        nudCurrent03.Value = CDec(TalkCmc.LEDs(3).maxCurrent)
        nudCurrent04.Value = CDec(TalkCmc.LEDs(4).maxCurrent)
        nudCurrent05.Value = CDec(TalkCmc.LEDs(5).maxCurrent)
        nudCurrent06.Value = CDec(TalkCmc.LEDs(6).maxCurrent)
        nudCurrent07.Value = CDec(TalkCmc.LEDs(7).maxCurrent)
        nudCurrent08.Value = CDec(TalkCmc.LEDs(8).maxCurrent)
        nudCurrent09.Value = CDec(TalkCmc.LEDs(9).maxCurrent)
        nudCurrent10.Value = CDec(TalkCmc.LEDs(10).maxCurrent)
        nudCurrent11.Value = CDec(TalkCmc.LEDs(11).maxCurrent)
        nudCurrent12.Value = CDec(TalkCmc.LEDs(12).maxCurrent)
        nudCurrent13.Value = CDec(TalkCmc.LEDs(13).maxCurrent)
        nudCurrent14.Value = CDec(TalkCmc.LEDs(14).maxCurrent)
        nudCurrent15.Value = CDec(TalkCmc.LEDs(15).maxCurrent)
        nudCurrent16.Value = CDec(TalkCmc.LEDs(16).maxCurrent)
        nudCurrent17.Value = CDec(TalkCmc.LEDs(17).maxCurrent)
        nudCurrent18.Value = CDec(TalkCmc.LEDs(18).maxCurrent)
        nudCurrent19.Value = CDec(TalkCmc.LEDs(19).maxCurrent)
        nudCurrent20.Value = CDec(TalkCmc.LEDs(20).maxCurrent)

        'Update NUmericUpDown values
        nudCh1_2.Value = CDec(TalkCmc.Controller.SendQuery("P1821"))
        nudCh3_10.Value = CDec(TalkCmc.Controller.SendQuery("P1822"))
        nudCh11_12.Value = CDec(TalkCmc.Controller.SendQuery("P1823"))
        nudCh13_20.Value = CDec(TalkCmc.Controller.SendQuery("P1824"))
    End Sub

#End Region

#End Region
#Region "form events"

    ''' <summary>
    ''' Restores the position saved in ServiceSettings and fills the boxes from the current TalkCmc
    ''' state before the form is first shown.
    ''' </summary>
    Private Sub ToolBoxViewAxes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Location = ServiceSettings.Default.LEDsSettingsLocation
        Me.Text = Service_Name

        UpdateLEDValues()
    End Sub

    ''' <summary>
    ''' A close by the user is cancelled and the form is only hidden, so the same instance can be
    ''' shown again. The position is saved only for other close reasons, so moving the window and
    ''' then closing it with the window's close button does not store the new location.
    ''' </summary>
    Private Sub ToolBoxViewAxes_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        Else
            ServiceSettings.Default.LEDsSettingsLocation = Me.Location
        End If
    End Sub

#End Region

#Region "overrides Service"

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "LED Channels"
        End Get
    End Property

    ''' <summary>
    ''' Returns the dispatch timing stored in ServiceSettings instead of a fixed value, so it can
    ''' change without a rebuild.
    ''' </summary>
    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 16
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Subscribes to TalkCmc's communication events here rather than in the constructor. The
    ''' toolbar visibility is then decided each time communication opens.
    ''' </summary>
    Protected Overrides Sub Service_OnLoad()
        AddHandler TalkCmc.CommunicationOpened, AddressOf Controller_CommunicationOpened
        AddHandler TalkCmc.CommunicationClosed, AddressOf Controller_CommunicationClosed

    End Sub

    ''' <summary>
    ''' Each dispatch call refreshes the whole form from TalkCmc, including the four controller
    ''' queries in UpdateLEDValues.
    ''' </summary>
    Public Overrides Sub Service_OnDispatchThread()

        UpdateLEDValues()

    End Sub

    ''' <summary>
    ''' The group-limit boxes and their labels appear only in advanced-user mode. The per-channel
    ''' checkboxes and value boxes are not affected.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        gbMaxBoardCurrent.Visible = flag
        nudCh1_2.Visible = flag
        nudCh3_10.Visible = flag
        nudCh11_12.Visible = flag
        nudCh13_20.Visible = flag
        lblChannel12.Visible = flag
        lblChannel310.Visible = flag
        lblChannel1112.Visible = flag
        lblChannel1320.Visible = flag

    End Sub

#End Region
End Class
