' Keeps a table of macros, each a command name paired with a short upper-case variable, loaded
' from text files and kept between sessions in user settings. Service_OnLoad restores saved macros
' into a dictionary keyed by the lower-cased display string and into a matching string collection
' that fills the list box, and Service_OnUnload writes the dictionary values back. Loading a file
' runs the parser on a worker thread while the UI thread polls it, passing progress, cancellation
' and any exception through shared fields, then merges the new strings into the list. Removing
' list items drops them from both collections. Window placement is saved only from Normal-state
' bounds.
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Diagnostics
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO
Partial Public Class MacroDefinitions
    Inherits ServiceUI

    'Special Initialization
    Private Shared source As String = Assembly.GetExecutingAssembly().GetName().Name
    ''' <summary>
    ''' Reported as the version argument of every trace event written by this form.
    ''' </summary>
    Private Shared version As String = Assembly.GetExecutingAssembly().GetName().Version.ToString

    ''' <summary>
    ''' Trace event ids are offsets from this base: +1 for a missing macro file and +2 for a failed
    ''' load.
    ''' </summary>
    Private Shared baseId As Integer = 50000


    ''' <summary>
    ''' Sets up the toolbar button and menu item with the Ctrl+M shortcut, both hidden until
    ''' Service_OnAdvancedUser shows them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the 'Windows Form Designer' component.
        Me.InitializeComponent()

        ' Add any initialization after the 'InitializeComponent()' call.
        Me.tsb.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsb.Image = Global.Vallerix.Cmm.Support.Toolbox.MacroDefinitions.My.Resources.Resources.MacroDefinitions
        Me.tsb.ImageTransparentColor = System.Drawing.Color.Silver
        Me.tsb.Name = "tsbMacroDefinitions"
        Me.tsb.Size = New System.Drawing.Size(23, 22)
        Me.tsb.ToolTipText = Me.Service_Name
        '
        'tsmiToolBox
        '
        Me.tsmi.Image = Global.Vallerix.Cmm.Support.Toolbox.MacroDefinitions.My.Resources.Resources.MacroDefinitions
        Me.tsmi.ImageTransparentColor = System.Drawing.Color.Silver
        Me.tsmi.Name = "tsmiMacroDefinitions"
        Me.tsmi.ShortcutKeyDisplayString = ""
        Me.tsmi.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.tsmi.Size = New System.Drawing.Size(157, 22)
        Me.tsmi.Text = Me.Service_Name
        Me.tsmi.ToolTipText = Me.Service_Name
        Me.tsmi.Visible = False
        Me.tsb.Visible = False

        ' The settings menu is disabled.
        Me.tsmiSettings.Visible = False
    End Sub

    'Events
    Private Sub ToolBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Restores the saved placement, which defaults to location 0,0, size 790x453 and Normal
        ' state.
        Me.Location = ServiceSettings.Default.Location
        Me.Size = ServiceSettings.Default.Size
        Me.WindowState = ServiceSettings.Default.WindowState
        Me.Text = Me.Service_Name
    End Sub

    ''' <summary>
    ''' When the user closes the form, the close is cancelled and the form is hidden, so the
    ''' instance and its macro collections stay alive. For any other close reason, the placement is
    ''' saved instead, using the last Normal-state bounds so that a maximized form reopens at its
    ''' normal size.
    ''' </summary>
    Private Sub ToolBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            e.Cancel = True
            MyBase.Hide()
        Else
            ServiceSettings.Default.WindowState = MyBase.WindowState
            ServiceSettings.Default.Size = Me.pToolBoxSize
            ServiceSettings.Default.Location = Me.pToolBoxLocation
        End If
    End Sub

    ''' <summary>
    ''' Updated only while the window is Normal, so minimize and maximize positions are never saved.
    ''' </summary>
    Private pToolBoxLocation As Drawing.Point
    Private Sub ToolBox_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If MyBase.WindowState = FormWindowState.Normal Then
            Me.pToolBoxLocation = MyBase.Location
        End If
    End Sub

    Private pToolBoxSize As Drawing.Size
    Private Sub ToolBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If MyBase.WindowState = FormWindowState.Normal Then
            Me.pToolBoxSize = MyBase.Size
        End If
    End Sub


#Region "IService"
    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Macro Definitions"
        End Get
    End Property

    ''' <summary>
    ''' A failure while reading the Macros setting is ignored and leaves macros Nothing, so the form
    ''' starts empty. Saved entries whose lower-cased display strings match are loaded once, and the
    ''' first one wins.
    ''' </summary>
    Protected Overrides Sub Service_OnLoad()
        Dim macros() As Macro = Nothing
        Try
            macros = ServiceSettings.Default.Macros
        Catch ex As System.Exception
        End Try
        If Not (macros Is Nothing) Then
            Dim macro As Macro
            For Each macro In macros
                If Not _macros.ContainsKey(macro.ToString.ToLower) Then
                    _macros.Add(macro.ToString.ToLower, macro)
                    _macrostrings.Add(macro.ToString)
                End If
            Next
        End If

        ' The list box shows the original-case strings, while the dictionary keys are lower-cased.
        Me.lbMacros.Items.AddRange(_macrostrings)
        Me.lbMacros.Items.Sort()

        ' hook up handlers
        AddHandler Me.lbMacros.ItemsRemoved, AddressOf Me.ListMacros_Changed
    End Sub

    ''' <summary>
    ''' The handler is unhooked before saving. ToArray(GetType(Macro)) builds the typed Macro()
    ''' array that the setting expects, in dictionary order rather than list order.
    ''' </summary>
    Protected Overrides Sub Service_OnUnload()
        ' unhook handlers
        RemoveHandler Me.lbMacros.ItemsRemoved, AddressOf Me.ListMacros_Changed

        Dim names As New ArrayList
        names.AddRange(_macros.Values)
        ServiceSettings.Default.Macros = names.ToArray(GetType(Macro))
    End Sub

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 1000
        End Get
    End Property

    ''' <summary>
    ''' Forcing the timer off, together with a dispatch time of 0, means this service does no
    ''' periodic work.
    ''' </summary>
    Public Overrides Sub Service_OnTimerEnabled(ByRef value As Boolean)
        value = False
    End Sub

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    ''' <summary>
    ''' The menu item and button follow the advanced-user flag, and an open form is hidden when
    ''' access is withdrawn.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        MyBase.Service_OnAdvancedUser(flag)
        Me.tsmi.Visible = flag
        Me.tsb.Visible = flag

        ' hide the form once we have lost access
        If (Me.Visible And flag = False) Then
            Me.Hide()
        End If
    End Sub
#End Region

#Region "Macros"
    Private useMacros As Boolean
    ''' <summary>
    ''' Written by the worker thread during a file load and by the UI on removal or clear, so both
    ''' sides lock on it.
    ''' </summary>
    Private _macros As New Dictionary(Of String, Macro)
    ''' <summary>
    ''' Display strings in their original case; they are the list box contents and are exposed for
    ''' autocomplete.
    ''' </summary>
    Private _macrostrings As New AutoCompleteStringCollection

    Public ReadOnly Property MacroStringCollection() As AutoCompleteStringCollection
        Get
            Return _macrostrings
        End Get
    End Property

    Public ReadOnly Property Macros() As Dictionary(Of String, Macro)
        Get
            Return _macros
        End Get
    End Property

#Region "loadfile thread handling"
    ''' <summary>
    ''' Shared with the worker thread: the UI sets the cancel flag, and the worker sets the percent,
    ''' the exception and the list of strings found during the current load.
    ''' </summary>
    Private loadFile_cancel As Boolean
    Private loadFile_percent As Integer
    Private loadFile_exception As Exception
    Private loadFile_path As String
    Private loadFile_macrostrings As New List(Of String)
    ''' <summary>
    ''' Parameterless entry point so it fits the thread start delegate. It stores any exception
    ''' instead of letting it end the thread, and bLoad_Click rethrows it after Join.
    ''' </summary>
    Private Sub LoadMacroFile()
        Try
            Me.loadFile_exception = Nothing
            LoadMacroFile(Me.loadFile_path)

        Catch ex As Exception
            Me.loadFile_exception = ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reads one macro per CR+LF or LF line. Text after ';' is a comment. Characters before the first
    ''' space, tab, '=' or ',' form the command; later non-separator characters are upper-cased into
    ''' the variable. For example, "Probe1 = p12 ; x" gives the command "Probe1" and the variable
    ''' "P12", listed as "Probe1 (P12)".
    ''' </summary>
    Private Sub LoadMacroFile(ByVal path As String)
        Dim line, cmd, var As String
        Dim i As Integer
        Dim firstcmd, varOK As Boolean
        Dim charc, charv As Char

        ' A fresh list per load, so strings from an earlier file are not merged a second time.
        Me.loadFile_macrostrings = New List(Of String)

        If File.Exists(path) Then
            ' Reads the whole file at once through legacy file number 1, which is closed even if
            ' the read fails.
            FileOpen(1, path, OpenMode.Input)
            Try
                line = InputString(1, LOF(1))
            Finally
                FileClose(1)
            End Try

            Dim lines() As String
            ' Splits on LF only; CR characters are dropped one by one in the loop below, so CR+LF
            ' files parse the same.
            lines = Split(line, vbLf)

            ' Split always returns at least one element, so this branch runs for every existing
            ' file, even an empty one.
            If lines.Length > 0 Then
                Me.useMacros = True

                Dim macro As Macro

                For Each line In lines
                    i += 1
                    cmd = ""
                    var = ""
                    firstcmd = False
                    For Each charc In line.ToCharArray
                        If charc = ";"c Then Exit For 'comments implementation
                        ' The first separator switches to the variable, and later separators are
                        ' skipped, so "A = B, C" gives the command "A" and the variable "BC".
                        If charc = " "c Or charc = vbTab Or charc = "="c Or charc = ","c Then
                            firstcmd = True
                        ElseIf charc <> Chr(13) And charc <> Chr(10) Then
                            If firstcmd Then
                                var = var & UCase(charc)
                            Else
                                cmd = cmd & charc
                            End If
                        End If
                    Next charc
                    ' From here, firstcmd is reused to mean that the leading letter of the
                    ' variable has been checked.
                    firstcmd = False
                    varOK = True
                    ' The variable must be one letter from I, P, M or Q followed by up to four
                    ' digits. "P12" and "Q" pass, while "X1", "PP", "P1A" and "P12345" fail.
                    ' Char.IsNumber also accepts Unicode numerals other than 0-9.
                    If cmd <> "" And var <> "" Then
                        ' one letter (I, P, M or Q), followed by only numbers (no space)
                        If var.Length <= 5 Then
                            For Each charv In var.ToCharArray
                                If firstcmd Then
                                    If Char.IsNumber(charv) Then
                                        ' no action if a number
                                    Else
                                        ' else (letter after digit) not allowed
                                        varOK = False
                                    End If
                                Else
                                    If charv = "I"c Or charv = "P"c Or charv = "M"c Or charv = "Q"c Then
                                        ' do nothing if a letter, is ok if one of those
                                    Else
                                        ' else (any other letter) not allowed
                                        varOK = False
                                        Exit For
                                    End If

                                    firstcmd = True
                                End If
                            Next
                        Else
                            varOK = False
                        End If
                    Else
                        varOK = False
                    End If

                    If varOK Then
                        macro = New Macro(cmd, var)
                        SyncLock Me._macros
                            ' A line whose lower-cased display string is already known, from
                            ' settings or earlier in the file, is silently skipped.
                            If Not (Me._macros.ContainsKey(macro.ToString.ToLower)) Then
                                Me._macros.Add(macro.ToString.ToLower, macro)
                                Me.loadFile_macrostrings.Add(macro.ToString)
                            End If
                        End SyncLock
                    End If

                    ' Cancel is checked only after a line is processed, so the line in progress is
                    ' still kept.
                    If Me.loadFile_cancel Then
                        Exit For
                    End If

                    ' Progress counts lines, not bytes; for example, the third of four lines gives
                    ' Int(300 / 4) = 75.
                    Me.loadFile_percent = Int(i * 100 / lines.Length)
                Next line
            End If
        Else
            ' A missing file is not an exception, so bLoad_Click treats it as a load that added
            ' nothing. The message box is shown from the worker thread.
            Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 1, "Macro file does not exist, macro loadind error" & vbCrLf & "Path: " & path)
            MsgBox("Macro file does not exist, macro loadind error" & vbCrLf & vbCrLf & "Path: " & path, MsgBoxStyle.Exclamation, Me.Service_Name)
        End If
    End Sub

    ''' <summary>
    ''' The removed items are display strings; lower-casing one finds its dictionary key, and the
    ''' entry is then removed from both collections.
    ''' </summary>
    Private Sub ListMacros_Changed(ByVal sender As Object, ByVal e As ListEventArgs)
        SyncLock Me._macros
            For Each macro As String In e.Items
                If _macros.ContainsKey(macro.ToLower) Then
                    Me._macros.Remove(macro.ToLower)
                    Me._macrostrings.Remove(macro)
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Also empties the current load's list so a later merge cannot bring back cleared strings.
    ''' </summary>
    Private Sub bClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bClear.Click
        SyncLock Me._macros
            Me._macros.Clear()
            Me._macrostrings.Clear()
            Me.loadFile_macrostrings.Clear()
        End SyncLock
        Me.lbMacros.Items.Clear()
        Me.lbMacros.Refresh()
    End Sub

    ''' <summary>
    ''' The exclusive block begun here is always ended in Finally, even when the load fails.
    ''' </summary>
    Private Sub bLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLoad.Click
        Me.OpenFileDialog1.Title = "Select macros map file..."
        Me.OpenFileDialog1.Multiselect = False
        Me.OpenFileDialog1.FileName = ""
        Me.OpenFileDialog1.Filter = "Macro files (*.tbl)|*.tbl|" & _
                                    "Map files (*.map)|*.map|" & _
                                    "CSV files (*.csv)|*.csv|" & _
                                    "All files (*.*)|*.*"

        If Me.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Me.Refresh()
            Try
                Me.Cursor = Cursors.AppStarting
                Dispatch_ExclusiveBlockBegin(Me, New EventArgs)

                Dim ofrm As New frmDownloadMSG
                ofrm.MdiParent = MyBase.MdiParent
                ofrm.Show()
                ofrm.Refresh()

                Me.loadFile_path = Me.OpenFileDialog1.FileName
                Me.loadFile_cancel = False
                Me.loadFile_percent = 0

                Dim thread As New System.Threading.Thread(AddressOf LoadMacroFile)
                thread.Name = "DownloadFile"
                thread.Start()

                ' Polls the worker every 10 ms while pumping messages, so the progress form stays
                ' responsive and its cancel request reaches the worker through loadFile_cancel.
                Do While thread.Join(10) = False
                    Try
                        If ofrm.cancel = True Then
                            Me.loadFile_cancel = True
                        End If
                        If Not ofrm.Procent = Me.loadFile_percent Then
                            ofrm.Procent = Me.loadFile_percent
                        End If
                        Application.DoEvents()
                        Threading.Thread.Sleep(10)
                    Catch ex As Exception
                        ' If the polling itself throws, the worker is aborted, and the loop
                        ' continues until Join reports that the thread has ended.
                        thread.Abort()
                    End Try
                Loop
                thread = Nothing

                ofrm.Close()
                ofrm.Dispose()

                ' Merges only after the thread has finished, then rebuilds and sorts the list from
                ' the full collection.
                Me._macrostrings.AddRange(Me.loadFile_macrostrings.ToArray)
                Me.lbMacros.Items.Clear()
                Me.lbMacros.Items.AddRange(Me._macrostrings)
                Me.lbMacros.Items.Sort()
                Me.lbMacros.Refresh()

                ' Rethrown after the merge, so partial results are kept and the error takes the
                ' same trace and message path as a UI-side failure.
                If Not Me.loadFile_exception Is Nothing Then
                    Throw Me.loadFile_exception
                End If

            Catch ex As Exception
                Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 2, "An error ocurred during macro file loadind")
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 2, ex)
                MsgBox("An error ocurred during macro file loadind, see log file for more details", MsgBoxStyle.Exclamation, Me.Service_Name)
            Finally
                Dispatch_ExclusiveBlockEnd(Me, New EventArgs)
                Me.Cursor = Cursors.Default
                Me.Refresh()
            End Try
        End If
    End Sub

#End Region

End Class

#Region "Structure Macro"
''' <summary>
''' A value-type pair whose ToString, "Name (Variable)", serves as the display text and,
''' lower-cased, as the dictionary key.
''' </summary>
Public Structure Macro
    Implements IComparable
    Sub New(ByVal name As String, ByVal var As String)
        Me.mName = name
        Me.mVariable = var
    End Sub

    Private mName As String
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Private mVariable As String
    Public Property Variable() As String
        Get
            Return mVariable
        End Get
        Set(ByVal value As String)
            mVariable = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return mName & " (" & mVariable & ")"
    End Function

    ''' <summary>
    ''' Orders by display string with culture-sensitive String.CompareTo; a Nothing argument throws
    ''' when ToString is called on it.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Me.ToString.CompareTo(obj.ToString)
    End Function
End Structure
#End Region

#Region "Configuration"
''' <summary>
''' Per-user settings behind one shared, synchronized instance, used for both window placement and
''' the saved macro table.
''' </summary>
Friend NotInheritable Class ServiceSettings
    Inherits System.Configuration.ApplicationSettingsBase

    Shared defaultInstance As ServiceSettings = _
    CType(System.Configuration.ApplicationSettingsBase.Synchronized( _
            New ServiceSettings()), ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    <System.ComponentModel.Browsable(False)> _
    <System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property Location() As Drawing.Point
        Get
            Return CType(Me("Location"), System.Drawing.Point)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Me("Location") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    <System.ComponentModel.Browsable(False)> _
    <System.Configuration.DefaultSettingValueAttribute("790, 453")> _
    Public Property Size() As System.Drawing.Size
        Get
            Return CType(Me("Size"), System.Drawing.Size)
        End Get
        Set(ByVal value As System.Drawing.Size)
            Me("Size") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    <System.ComponentModel.Browsable(False)> _
    <System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property WindowState() As System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("WindowState"), System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As System.Windows.Forms.FormWindowState)
            Me("WindowState") = value
        End Set
    End Property

    ''' <summary>
    ''' Has no default value, unlike the placement settings; Service_OnLoad handles a Nothing result
    ''' or a read failure.
    ''' </summary>
    <System.Configuration.UserScopedSetting()> _
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property Macros() As Macro()
        Get
            Return DirectCast(Me.Item("Macros"), Macro())
        End Get
        Set(ByVal value As Macro())
            Me("Macros") = value
        End Set
    End Property

End Class
#End Region
