' A watch window lets the user build a list of controller variables, shows them in a grid, and has
' the service dispatch thread refresh their values by sending them to the controller in batches.
' Entries are added through a text box that can map macro names to variables once the
' MacroDefinitions service has loaded. The list is bound to the grid's DataSource, and every
' access goes through the DataList property, which creates an empty list on demand. The list can
' be opened and saved as XML, or imported from a .WTB text file. Its path is kept in _data_path
' and stored in the settings on unload, so the next Service_OnLoad reopens the same file.
Imports Vallerix.Cmm.Support.Services.ServiceUI
Imports Vallerix.Cmm.Support.Toolbox.MacroDefinitions
Imports System.Xml
Imports System.Xml.Serialization
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer
Imports System.IO
Imports Vallerix.Diagnostics

Public Class ToolBoxViewWatch
    Inherits Services.ServiceUI
    ''' <summary>
    ''' Assembly name and version are passed as source and version arguments to every
    ''' Trace.TraceEvent call here; the name is also the MsgBox title in bAdd_Click.
    ''' </summary>
    Public Shared source As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    ''' <summary>
    ''' Event ids are offset from this base: baseId + 1 marks open errors and baseId + 2 marks save
    ''' errors.
    ''' </summary>
    Public Shared baseId As Integer = 70000

#Region "Controls Constructor"
    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        tsb.Image = My.Resources.Watch
        ' Toolbar button, menu item and settings item all take their text and tooltip from
        ' Service_Name, so renaming the service renames all three.
        tsb.ImageTransparentColor = Color.Silver
        tsb.Name = "tsbWatch"
        tsb.Size = New System.Drawing.Size(23, 22)
        tsb.ToolTipText = Me.Service_Name
        tsmi.Image = My.Resources.Watch
        tsmi.ImageTransparentColor = Color.Silver
        tsmi.Name = "tsmiWatch"
        tsmi.ShortcutKeyDisplayString = ""
        ' F10 is bound as the menu shortcut for this window.
        tsmi.ShortcutKeys = System.Windows.Forms.Keys.F10
        tsmi.Size = New System.Drawing.Size(157, 22)
        tsmi.Text = Me.Service_Name
        tsmiSettings.Name = "tsmiSettingsWatch"
        tsmiSettings.Size = New System.Drawing.Size(150, 22)
        tsmiSettings.Text = Me.Service_Name & " ..."
    End Sub
#End Region

    Private Sub ToolBoxViewWatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Restores the bounds that FormClosing last wrote to the settings.
        Me.Location = ServiceSettings.Default.ToolBoxViewWatchLocation
        Me.Size = ServiceSettings.Default.ToolBoxViewWatchSize
        Me.Text = Me.Service_Name
    End Sub

    Private Sub ToolBoxViewWatch_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Den ToolBoxViewWatch, anstatt zu schließen, verstecken, um die Refresh Funktion zu ermöglich
        If e.CloseReason = CloseReason.UserClosing Then
            ' A user close is cancelled and the form only hidden, so the service and its dispatch
            ' refresh keep running and the form can be shown again.
            e.Cancel = True
            Me.Hide()
        End If
        ' Bounds are saved on every close attempt, cancelled or not, so Load can restore them.
        ServiceSettings.Default.ToolBoxViewWatchLocation = Me.Location
        ServiceSettings.Default.ToolBoxViewWatchSize = Me.Size
    End Sub

#Region "Service Interface"

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Watch"
        End Get
    End Property

    Protected Overrides Sub Service_OnLoad()
        ' The stored array comes from Service_OnUnload, which always writes one element; an empty
        ' path there makes OpenFile read nothing.
        Dim DataPath() As String = ServiceSettings.Default.DataPath
        If DataPath IsNot Nothing Then
            OpenFile(DataPath(0))
        End If
    End Sub

    Private _macrodefinitions As MacroDefinitions.MacroDefinitions
    Protected Overrides Sub Service_OnServiceLoaded(ByVal s As Vallerix.Services.IService)
        ' Exact type match, so only the MacroDefinitions service itself, not a derived type,
        ' enables macro autocomplete.
        If s.GetType Is GetType(MacroDefinitions.MacroDefinitions) Then
            _macrodefinitions = s
            'Es wird davon ausgegangen, dass keine neuen Makros während der Laufzeit geladen werden.
            tbAdd.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            tbAdd.AutoCompleteSource = AutoCompleteSource.CustomSource
            ' The suggestion list is taken once, when the service arrives, and is not refreshed
            ' later.
            tbAdd.AutoCompleteCustomSource = _macrodefinitions.MacroStringCollection
        End If
    End Sub

    Protected Overrides Sub Service_OnServiceUnLoaded(ByVal s As Vallerix.Services.IService)
        If s.GetType Is GetType(MacroDefinitions.MacroDefinitions) Then
            _macrodefinitions = Nothing
            ' Without the macro service, bAdd_Click strips spaces and does no macro lookup.
            tbAdd.AutoCompleteCustomSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Re-entrancy guard: a dispatch call that arrives while one is still running returns at once
    ''' instead of sending overlapping queries.
    ''' </summary>
    Private DispatchThreadEntered As Boolean
    Public Overrides Sub Service_OnDispatchThread()
        If DispatchThreadEntered Then Exit Sub
        DispatchThreadEntered = True
        Try


            Dim DataListItem As DataItem
            Dim Result As String = ""
            Dim CmmResults() As String
            Dim ListId As Integer
            Dim NewData As Boolean
            Dim s As String = Nothing
            Dim tempQuerys As New ArrayList()

            For Each DataListItem In DataList
                ' Variables are concatenated until adding the next one would pass 159 characters;
                ' then the batch is closed with vbCr. Example with three 60-character variables:
                ' 60, then 120, then 180 > 159, so "first+second" is flushed and the third starts
                ' a new batch, giving two queries.
                If Not s Is Nothing AndAlso s.Length + DataListItem.Variable.Length > 159 Then
                    tempQuerys.Add(s & vbCr)
                    s = Nothing
                End If
                ' A single variable longer than the limit still forms its own batch, because the
                ' check only flushes when s already holds text.
                s = s & DataListItem.Variable
            Next
            If Not s Is Nothing Then
                tempQuerys.Add(s & vbCr)
            End If

            For Each s In tempQuerys
                ' Each batch is one request; the reply is expected to hold one vbCr-separated
                ' value per variable, in the same order.
                Result = TalkCmc.Controller.Send(s)

                If Not Result Is Nothing Then
                    CmmResults = Split(Result, vbCr)

                    ' ListId runs across all batches, so the n-th non-empty value over all replies
                    ' goes to the n-th list item. Example: reply "1.5" & vbCr & "2.0" & vbCr
                    ' splits into "1.5", "2.0", "" and fills items 0 and 1; the empty piece is
                    ' skipped.
                    For Each CmmResult As String In CmmResults
                        If CmmResult <> "" Then
                            ' Values beyond the list length are dropped instead of indexing past
                            ' the end.
                            If ListId < DataList.Count Then
                                DataListItem = DataList.Item(ListId)
                                DataListItem.Value = CmmResult
                                ListId = ListId + 1
                            End If
                        End If
                    Next
                End If
                ' Set after each sent batch, even one whose reply is Nothing, so the grid repaints
                ' whenever at least one batch was sent.
                NewData = True
            Next

            If NewData Then
                ListBoxViewWatch.Refresh()
            End If
        Catch ex As Exception
            ' The guard is cleared before rethrowing, so a failed round does not block every later
            ' dispatch.
            DispatchThreadEntered = False
            Throw ex
        End Try
        DispatchThreadEntered = False
    End Sub

    Protected Overrides Sub Service_OnUnload()
        If DataList.DataModified Then
            ' Unsaved changes are offered for saving before the path is stored; with an empty
            ' _data_path, SaveFile asks for a location.
            Dim result As MsgBoxResult = MsgBox("The watch data list has some changes, do you want to save them?" & vbCrLf & _data_path, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Service_Name)
            If result = MsgBoxResult.Yes Then SaveFile(_data_path)
        End If
        Dim DataPath(0) As String
        DataPath(0) = _data_path
        ' Saved as a one-element array so Service_OnLoad can reopen this file on the next start.
        ServiceSettings.Default.DataPath = DataPath
    End Sub

    Public Overrides Property Service_Enabled() As Boolean
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    Protected Overrides Sub Service_TsmiSettingsOnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim _ToolBoxPropertyViewer As ToolBoxPropertyViewer
        ' The property viewer is another running service; it is shown, restored if minimised, and
        ' pointed at this service's settings.
        _ToolBoxPropertyViewer = Service_GetRunningService(GetType(ToolBoxPropertyViewer))
        _ToolBoxPropertyViewer.Show()
        If _ToolBoxPropertyViewer.WindowState = FormWindowState.Minimized Then _ToolBoxPropertyViewer.WindowState = FormWindowState.Normal
        _ToolBoxPropertyViewer.SelectedObject = ServiceSettings.Default
    End Sub

#End Region

#Region "DataList"

    Private Property DataList() As DataItemList
        Get
            'Neue Liste erstellen, wenn die aktuelle noch nicht erstellt wurde.
            If ListBoxViewWatch.DataSource Is Nothing Then
                ' Lazy creation means any read of DataList, even right after DataSource was set to
                ' Nothing, returns a fresh empty list.
                ListBoxViewWatch.DataSource = New DataItemList
            End If
            'Datenquelle zurückgeben, um direkt auf das Objekt zuzugreifen.
            Return ListBoxViewWatch.DataSource
        End Get
        Set(ByVal value As DataItemList)
            'Die Liste im Innern neu setzen (ColumnHeadersText wird nicht gespeichert).
            ListBoxViewWatch.DataSource = value
            'Die 3. Spalte editierbar machen.
            If ListBoxViewWatch.Columns.Count >= 3 Then ListBoxViewWatch.Columns(2).ReadOnly = False
        End Set
    End Property
    Private Sub ListBoxViewWatch_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListBoxViewWatch.CellEnter
        ' Entering the value column starts editing right away, with the existing text selected
        ' (BeginEdit(True)).
        If ListBoxViewWatch.CurrentCell.ColumnIndex = 2 Then
            ListBoxViewWatch.CurrentCell.Selected = True
            ListBoxViewWatch.BeginEdit(True)
        End If
    End Sub

    Private Property Data As DataItem()
        Get
            'Datenquelle zurückgeben, um direkt auf das Objekt zuzugreifen.
            Return DataList.ToArray
        End Get
        Set(ByVal value As DataItem())
            'Neue Liste erstellen und altes Array einfügen.
            Dim NewList As New DataItemList
            ' Wraps a plain array, such as one loaded from a file, in a new bound list; this
            ' setter does not reset the third column's ReadOnly flag as DataList's setter does.
            NewList.AddRange(value)
            'Die Liste im Innern aktualisieren (ColumnHeadersText wird nicht gespeichert).
            Me.ListBoxViewWatch.DataSource = NewList
        End Set
    End Property

    'Text und Variable einer neuen Zeile im ParameterListView speichern.
    Private Sub bAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdd.Click
        Dim Variable As String
        Dim LowerCaseVariable As String
        Variable = tbAdd.Text
        'Leerzeichen werden vom Parser bei der Übermittelung gelöscht.
        If _macrodefinitions Is Nothing Then
            ' With the macro service loaded, spaces are kept so that macro names containing spaces
            ' can still match.
            Variable = Replace(Variable, " ", "")
        End If
        Variable = Replace(Variable, vbCr, "")
        LowerCaseVariable = LCase(Variable)

        If Variable <> "" Then
            For Each listitem As DataItem In DataList
                ' Duplicates are checked against the raw typed text, ignoring case; if any
                ' existing item's Name matches, nothing is added.
                If listitem.Name.ToLower = tbAdd.Text.ToLower Then
                    Exit Sub
                End If
            Next

            Dim newitem As New DataItem
            ' Macro keys are looked up in lower case; on a match, Macro keeps the typed text and
            ' Variable becomes the macro's variable.
            If (Not _macrodefinitions Is Nothing) AndAlso _macrodefinitions.Macros.ContainsKey(LowerCaseVariable.ToLower) Then
                newitem.Macro = Variable
                Variable = _macrodefinitions.Macros.Item(LowerCaseVariable.ToLower).Variable
            End If
            newitem.Variable = Variable

            LowerCaseVariable = Variable.ToLower
            ' The test looks for i, m, p or q anywhere in the variable, then drops the first
            ' character and parses the rest. Example: "m100" gives 100 <= 8291 and is added
            ' without a prompt; "m9000" asks "Invalid Item!"; "abcm5" gives "bcm5", fails to parse
            ' and asks "Warning!".
            If LowerCaseVariable.Contains("i") Or LowerCaseVariable.Contains("m") Or LowerCaseVariable.Contains("p") Or LowerCaseVariable.Contains("q") Then
                LowerCaseVariable = LowerCaseVariable.Remove(0, 1)
                Try
                    If Convert.ToInt32(LowerCaseVariable) <= 8291 Then
                    Else
                        If MsgBox("Invalid Item!" & vbCrLf & "Are you sure to add this item?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, source) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                Catch ex As Exception
                    If MsgBox("Warning!" & vbCrLf & "Are you sure to add this item?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, source) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End Try
            Else
                ' A variable without any of those letters is only added if the user confirms.
                If MsgBox("Invalid Item!" & vbCrLf & "Are you sure to add this item? (" & tbAdd.Text & ")", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, source) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            DataList.Add(newitem)
            ' Assigning the list to itself runs the setter, which binds the same list to the grid
            ' again and makes the value column editable again.
            DataList = DataList
        End If
    End Sub

    'Zurufen, wenn eine Taste im ParameterListView gedrückt wird. Mit Delete, Backspace und dem editieren nach Werten eingeben können.
    Private Sub ListBoxViewWatch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListBoxViewWatch.KeyPress
        ' Backspace (code 8) clears the value cell when it is current; anywhere else it removes
        ' the selected rows through the context menu item.
        If Asc(e.KeyChar) = 8 Then
            If ListBoxViewWatch.CurrentCell IsNot Nothing AndAlso ListBoxViewWatch.CurrentCell.ColumnIndex = 2 Then
                ListBoxViewWatch.CurrentCell.Value = ""
            Else
                RemoveItemToolStripMenuItem.PerformClick()
            End If
        Else
            Dim Editable As Boolean = False
            For Each Row As DataGridViewRow In ListBoxViewWatch.Rows
                ' Editable ends up true only when the current cell is in the value column; the row
                ' loop does not change the result.
                If ListBoxViewWatch.CurrentCell.ColumnIndex = 2 Then Editable = True
            Next
            If Editable Then
                If ListBoxViewWatch.CurrentCell.Value IsNot Nothing Then
                    ' Typed characters are added to the end of the value cell, so typing fills the
                    ' cell without opening an editor.
                    ListBoxViewWatch.CurrentCell.Value += e.KeyChar
                Else
                    ListBoxViewWatch.CurrentCell.Value = e.KeyChar
                End If
            Else
                tbAdd.Focus()
                ' Typing on a non-editable cell starts a new entry: focus moves to tbAdd, which
                ' gets the typed character, with the caret after it.
                tbAdd.Text = e.KeyChar
                tbAdd.SelectionLength = 0
                tbAdd.SelectionStart = 1
            End If
        End If
    End Sub

    Private Sub tbAdd_KeyDown(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbAdd.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter is forwarded as a KeyPress with ChrW(13), which equals vbCr, so tbAdd_KeyPress
            ' handles it; suppressing the key stops the default beep.
            tbAdd_KeyPress(Me, New System.Windows.Forms.KeyPressEventArgs(ChrW(e.KeyCode)))
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub tbAdd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbAdd.KeyPress
        If e.KeyChar = vbCr Then
            bAdd.PerformClick()
            ' The text is selected after adding, so the next typed text replaces it.
            tbAdd.SelectAll()
            e.Handled = True
        End If
    End Sub

#End Region

#Region "File"
    ''' <summary>
    ''' Holds the path the list was last read from or saved to; an empty value makes SaveFile ask
    ''' for a location.
    ''' </summary>
    Private _data_path As String
    Private Sub OpenFile(ByVal filePath As String)
        Dim NewData As DataItem() = Nothing
        Dim fs As FileStream = Nothing
        Dim FileXML As XmlSerializer

        'Nachfragen ob die bestehende Liste gespeichert werden soll, wenn diese geändert worden ist
        If DataList.DataModified Then
            ' The current list is offered for saving before it is replaced.
            Dim result As MsgBoxResult = MsgBox("The watch data list has some changes, do you want to save them?" & vbCrLf & _data_path, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Service_Name)
            If result = MsgBoxResult.Yes Then SaveFile(_data_path)
        End If

        'Pfad anfordern wenn Parameter=" "
        If filePath = " " Then
            ' A single space as the path means ask the user; an empty string means read nothing.
            Dim openfiledialog As New OpenFileDialog
            Dim result As MsgBoxResult
            openfiledialog.Title = Service_Name & " - Select the watch data list to open"
            openfiledialog.Filter = "Watch Files (*.pswatch, *.WTB)|*.pswatch;*.WTB"
            openfiledialog.AddExtension = True
            result = openfiledialog.ShowDialog
            ' The dialog result is compared numerically: DialogResult.OK and MsgBoxResult.Ok are
            ' both 1.
            If result = MsgBoxResult.Ok Then
                filePath = openfiledialog.FileName
            Else
                Exit Sub
            End If
        End If

        'Liste einlesen
        If filePath <> "" Then
            ' This check ignores case: any ".WTB" extension goes to the text import, and
            ' every other extension is read as XML.
            If String.Equals(Path.GetExtension(filePath), ".WTB", StringComparison.OrdinalIgnoreCase) Then
                ' The text import returns Nothing when no lines could be read, and it always
                ' leaves _data_path empty.
                NewData = OpenPWinFile(filePath)
            Else
                Try
                    fs = File.Open(filePath, FileMode.Open)
                    FileXML = New XmlSerializer(GetType(DataItem()))
                    ' DTD processing is prohibited, so the XML reader rejects any document type
                    ' definition.
                    NewData = FileXML.Deserialize(XmlReader.Create(fs, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit}))
                    ' The path is kept only after a successful read, so a later Save writes back
                    ' to the same file.
                    _data_path = filePath
                Catch ex As Exception
                    Trace.TraceEvent(ToolBoxViewWatch.source, ToolBoxViewWatch.version, TraceEventType.Error, ToolBoxViewWatch.baseId + 1, ex.ToString)
                    MsgBox("An error occurred while opening the file" & vbCrLf & filePath & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Service_Name)
                    ' After a failed read, Save asks for a new location instead of reusing the bad
                    ' path.
                    _data_path = ""
                Finally
                    ' The stream is closed on success and on failure alike.
                    If fs IsNot Nothing Then fs.Close()
                    fs = Nothing
                    FileXML = Nothing
                End Try
            End If

            'Liste aktualisieren
            If NewData IsNot Nothing Then Data = NewData
            'Modified-Flag zurücksetzen.
            DataList.DataModified = False
        End If
    End Sub

    'Lade Datei aus dem PWin3-Format
    Private Function OpenPWinFile(ByVal path As String) As DataItem()
        Dim sr As StreamReader = Nothing
        Dim data As New ArrayList
        Try
            sr = New StreamReader(path)
            While Not sr.EndOfStream
                ' Each line has the form name=variable, optionally followed by a ";" comment. Only
                ' the text before the first ";" is split at "=", and lines with no "=" are
                ' skipped.
                Dim line As String = sr.ReadLine
                Dim Comments As String() = Split(line, ";")
                If Comments IsNot Nothing Then
                    Dim Variables As String() = Split(Comments(0), "=")
                    If (Variables IsNot Nothing) AndAlso (Variables.Length > 1) Then
                        Dim newitem As New DataItem
                        ' Example: "Temp=I42;note" gives Macro "Temp (I42)" and Variable "I42";
                        ' "I42=I42" sets only Variable.
                        If Variables(0) <> Variables(1) Then newitem.Macro = Variables(0) & " (" & Variables(1) & ")"
                        newitem.Variable = Variables(1)
                        data.Add(newitem)
                    End If
                End If
            End While
            ' Cleared so that saving an imported list asks for a new .pswatch path instead of
            ' writing XML over the .WTB file.
            _data_path = ""
        Catch ex As Exception
            Trace.TraceEvent(ToolBoxViewWatch.source, ToolBoxViewWatch.version, TraceEventType.Error, ToolBoxViewWatch.baseId + 1, ex.ToString)
            MsgBox("An error occurred while opening the file" & vbCrLf & path & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Service_Name)
            _data_path = ""
        Finally
            If sr IsNot Nothing Then sr.Close()
            sr = Nothing
        End Try

        If data.Count > 0 Then
            ' Returning Nothing for an empty result makes OpenFile keep the current list.
            Return data.ToArray(GetType(DataItem))
        Else
            Return Nothing
        End If
    End Function

    Private Sub SaveFile(ByVal path As String)
        Dim data As DataItem() = Nothing
        Dim fs As FileStream = Nothing
        Dim FileXML As XmlSerializer

        'Pfad anfordern wenn keiner angegeben wurde
        If path = "" Then
            Dim savefiledialog As New SaveFileDialog
            Dim result As MsgBoxResult
            savefiledialog.Title = Service_Name & " - Enter the path for the watch data list to save"
            savefiledialog.Filter = "Watch Files (*.pswatch)|*.pswatch"
            ' Saving always uses the XML format; .WTB is only read.
            savefiledialog.AddExtension = True
            result = savefiledialog.ShowDialog
            If result = MsgBoxResult.Ok Then
                path = savefiledialog.FileName
            Else
                Exit Sub
            End If
        End If

        'Daten holen
        data = Me.Data

        'Liste speichern
        Try
            ' FileMode.Create truncates an existing file before it is written.
            fs = File.Open(path, FileMode.Create)
            FileXML = New XmlSerializer(data.GetType)
            FileXML.Serialize(fs, data)
            ' The path is remembered only after a successful write, so a plain Save later goes to
            ' the same file.
            _data_path = path
        Catch ex As Exception
            Trace.TraceEvent(ToolBoxViewWatch.source, ToolBoxViewWatch.version, TraceEventType.Error, ToolBoxViewWatch.baseId + 2, ex.ToString)
            MsgBox("An error occurred while saving the file" & vbCrLf & path & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Service_Name)
            _data_path = ""
            ' Leaving early skips the flag reset below, so the list still counts as modified and
            ' the save prompt appears again.
            Exit Sub
        Finally
            If fs IsNot Nothing Then fs.Close()
            fs = Nothing
            FileXML = Nothing
        End Try

        'Modified-Flag zurücksetzen.
        DataList.DataModified = False
    End Sub

    Private Sub CloseFile()
        'Der Benutzer fragen, ob die geöffnete Liste gespeichert werden soll.
        If DataList.DataModified Then
            Dim result As MsgBoxResult = MsgBox("The watch data list has some changes, do you want to save them?" & vbCrLf & _data_path, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Service_Name)
            If result = MsgBoxResult.Yes Then SaveFile(_data_path)
        End If
        'Liste löschen.
        Me.ListBoxViewWatch.DataSource = Nothing
        ' After clearing, the next DataList access creates a new empty list and the next Save asks
        ' for a path.
        _data_path = ""
        'Modified-Flag zurücksetzen.
        DataList.DataModified = False
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        ' A single space tells OpenFile to show the file dialog.
        OpenFile(" ")
    End Sub
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        CloseFile()
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        SaveFile(_data_path)
    End Sub
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        ' An empty path makes SaveFile ask for a location even when a file is already open.
        SaveFile("")
    End Sub
    Private Sub ClearToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearToolStripMenuItem.Click
        ' Only unbinds the list; _data_path stays, so Save writes the new list to the same file.
        Me.ListBoxViewWatch.DataSource = Nothing
    End Sub
#End Region

    Private Sub ListBoxViewWatchContextMenuStrip_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ListBoxViewWatchContextMenuStrip.Opening
        If ListBoxViewWatch.SelectedRows IsNot Nothing Then
            RemoveItemToolStripMenuItem.Visible = True
        Else
            RemoveItemToolStripMenuItem.Visible = False
        End If
    End Sub

    Private Sub RemoveItemToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveItemToolStripMenuItem.Click
        Dim row As DataGridViewRow
        ' Rows are not removed while the current cell is in the value column, so Backspace while
        ' editing does not delete rows.
        If ListBoxViewWatch.CurrentCell IsNot Nothing AndAlso ListBoxViewWatch.CurrentCell.ColumnIndex <> 2 Then
            Dim indices As New List(Of Integer)
            For Each row In ListBoxViewWatch.SelectedRows
                indices.Add(row.Index)
            Next
            ' Indices are removed from highest to lowest so that removing one row does not shift
            ' the others. Example: with rows 1 and 3 selected, 3 is removed first, then 1.
            indices.Sort()
            indices.Reverse()
            For Each index As Integer In indices
                DataList.RemoveAt(index)
            Next
            ' Re-binding through the setter shows the shortened list and keeps the value column
            ' editable.
            DataList = DataList
        End If
    End Sub
End Class
