' Keeps one shared table of CNC move records and persists it as a semicolon-separated text file in
' the current user's application data folder. GetTable loads the table lazily on first use and
' then returns the cached instance. Save writes that same instance back to the file. Create
' defines the column layout that FromCSV and ToCSV rely on, and fields are matched by position,
' not by header. Trace calls use distinct baseId offsets to tell Save, Create and Load failures
' apart.
#Region " CVS-Operations "
Imports Vallerix.Cmm.Driver.Devices
Imports System.IO
Imports System.Text

Public Class CNCMovesData

#Region " [STATIC-MEMBERS] "
    ''' <summary>
    ''' Cached table shared by all callers; stays Nothing until GetTable first runs, and Save writes
    ''' nothing while it is Nothing.
    ''' </summary>
    Private Shared pCNCMovesDataTable As DataTable
    Public Const CNCMoveTable1 As String = "CncMoveTable.csv"

    ''' <summary>
    ''' A missing file gives an empty table from Create rather than Nothing, so callers receive an
    ''' empty table with all columns on first run.
    ''' </summary>
    Public Shared Function GetTable() As DataTable
        If pCNCMovesDataTable Is Nothing Then
            pCNCMovesDataTable = Load()
            If pCNCMovesDataTable Is Nothing Then pCNCMovesDataTable = Create()
        End If
        If pCNCMovesDataTable IsNot Nothing Then Return pCNCMovesDataTable
        Return Nothing
    End Function



    Public Shared Sub Save()
        Dim sr As StreamWriter = Nothing
        Try
            If pCNCMovesDataTable IsNot Nothing Then
                Dim str As String
                ' Committing pending edits first clears row states; the text written does not
                ' depend on them.
                pCNCMovesDataTable.AcceptChanges()
                ' False overwrites the whole file each time instead of appending rows.
                sr = New System.IO.StreamWriter(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData + "\" + "CncMoveTable.csv", False)
                str = ToCSV(pCNCMovesDataTable)
                sr.Write(str)
            End If
        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            Vallerix.Diagnostics.Trace.TraceData(GetType(CncMoveTable).FullName, CncMoveTable.version, TraceEventType.Error, CncMoveTable.baseId + 3, ex)
        Finally
            If sr IsNot Nothing Then
                sr.Flush()
                sr.Close()
                sr.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Passing True to StreamReader lets a byte order mark choose the encoding.
    ''' </summary>
    Private Shared Function Load() As DataTable
        Dim sr As StreamReader = Nothing
        Try
            If File.Exists(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData + "\" + "CncMoveTable.csv") Then
                Dim str As String
                sr = New StreamReader(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData + "\" + "CncMoveTable.csv", True)
                str = sr.ReadToEnd()
                Return FromCSV(str)
            End If
        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            Vallerix.Diagnostics.Trace.TraceData(GetType(CncMoveTable).FullName, CncMoveTable.version, TraceEventType.Error, CncMoveTable.baseId + 5, ex)
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
        End Try
        Return Create()
    End Function

    ''' <summary>
    ''' Rows are split on CR and stray CR/LF are stripped, so the CRLF line ends written by ToCSV
    ''' round-trip. Blank lines are skipped.
    ''' </summary>
    Private Shared Function FromCSV(ByVal str As String) As DataTable
        Dim dt As DataTable
        Dim r As DataRow
        Dim s As String
        Dim a As String()
        Dim p() As String
        Dim i As Integer
        dt = Create()
        a = str.Split(New Char() {ControlChars.Cr})
        For Each s In a
            s = s.Replace(ControlChars.Cr, "")
            s = s.Replace(ControlChars.Lf, "")
            If s <> "" Then
                r = dt.NewRow
                dt.Rows.Add(r)
                ' Fields map to columns by position: "2;7;1.5" gives Type 2, ID 7 and Val01 1.5,
                ' and the remaining columns stay DBNull. Extra fields are ignored.
                p = s.Split(New Char() {";"c})
                For i = 0 To dt.Columns.Count - 1

                    If i <= p.Length - 1 Then
                        ' Val always reads '.' as the decimal point and yields 0 for empty or
                        ' non-numeric text.
                        r(i) = Val(p(i))
                    End If

                Next
            End If
        Next
        dt.AcceptChanges()
        Return dt
    End Function

    Private Shared Function ToCSV(ByVal table As DataTable) As String
        Dim sb As New StringBuilder
        Dim r As DataRow
        For Each r In table.Rows
            Dim i As Integer
            For i = 0 To table.Columns.Count - 1
                ' Invariant culture keeps '.' as the decimal separator to match Val on load.
                ' DBNull becomes an empty field, which reloads as 0.
                sb.Append(Convert.ToString(r.Item(i), System.Globalization.CultureInfo.InvariantCulture))
                sb.Append(CType(IIf(i = table.Columns.Count - 1, ControlChars.NewLine, ";"), String))
            Next
        Next
        Return sb.ToString
    End Function

    Private Shared Function Transform() As DataTable
        Return Create()
    End Function

    ''' <summary>
    ''' Columns are Type and ID as Integer, Val01 to Val11 and Par1 as Double, 14 in total. FromCSV
    ''' and ToCSV depend on this order.
    ''' </summary>
    Private Shared Function Create() As DataTable
        Dim crTable As DataTable
        Try
            crTable = New DataTable
            crTable.Columns.Add("Type", GetType(Integer))
            crTable.Columns.Add("ID", GetType(Integer))
            crTable.Columns.Add("Val01", GetType(Double))
            crTable.Columns.Add("Val02", GetType(Double))
            crTable.Columns.Add("Val03", GetType(Double))
            crTable.Columns.Add("Val04", GetType(Double))
            crTable.Columns.Add("Val05", GetType(Double))
            crTable.Columns.Add("Val06", GetType(Double))
            crTable.Columns.Add("Val07", GetType(Double))
            crTable.Columns.Add("Val08", GetType(Double))
            crTable.Columns.Add("Val09", GetType(Double))
            crTable.Columns.Add("Val10", GetType(Double))
            crTable.Columns.Add("Val11", GetType(Double))
            crTable.Columns.Add("Par1", GetType(Double))
            crTable.TableName = CNCMoveTable1
            crTable.AcceptChanges()
        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            Vallerix.Diagnostics.Trace.TraceData(GetType(CncMoveTable).FullName, CncMoveTable.version, TraceEventType.Error, CncMoveTable.baseId + 4, ex)
            ' Rethrown after tracing, so GetTable and Load do not swallow a failure here.
            Throw ex
        End Try
        Return crTable
    End Function

#End Region


End Class

#End Region
