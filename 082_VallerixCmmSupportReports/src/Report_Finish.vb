' Builds the final HTML report. A template folder, chosen by controller type, is copied into a
' folder the user picks, and its Report.htm is read into tbuffer. FindReplace then fills tbuffer
' from every object in the inherited data collection, and the result is written back and opened
' with explorer. Template keys have the form full type name, dot, property name, while image and
' CsvData properties become files instead of text.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.IO
Imports Vallerix.Cmm.Driver.Devices

Public Class ReportFinish
    Inherits RepContent


    'report data
    Private pData As New ReportFinishData

    Public Shared ClassKey As Integer = 33

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Finish"
        End Get
    End Property

    Protected Overrides Sub OnDataCollectionChanged()

        'Add the data to the datacollection when it is set.
        If Not pDataCollection.Contains(pData) Then
            pDataCollection.Add(pData)
        End If

    End Sub

    Public Overrides Sub OnDoJob()
        ' PerformClick raises Click only when the button can be selected. Automatic is cleared
        ' after the handler returns, whether the dialog was confirmed or cancelled.
        cmdCreate.PerformClick()
        Automatic = False
    End Sub

    ''' <summary>
    ''' tbuffer holds the template text between reading and writing. It is Nothing before the first
    ''' create, so FindReplace needs the template loaded before it replaces text.
    ''' </summary>
    Dim tbuffer As String

    Public Sub cmdCreate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCreate.Click

        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

            Me.ParentForm.MdiParent.Refresh()

            ' Type 4 and above copy Default2040 and lower types copy Default2030; for example,
            ' TypeNumber 3 selects Default2030. Same-named files in the chosen folder are
            ' overwritten.
            If CInt(TalkCmc.TypeNumber) >= 4 Then
                'select the new cmm template
                CopyDirectory(My.Application.Info.DirectoryPath & "\Reports\Default2040\", FolderBrowserDialog1.SelectedPath)

            Else
                'select the old cmm template
                CopyDirectory(My.Application.Info.DirectoryPath & "\Reports\Default2030\", FolderBrowserDialog1.SelectedPath)
            End If

            'Read the copied document
            Dim sr As StreamReader
            ' Report.htm sits directly in the chosen folder because CopyDirectory copies the
            ' template's contents, not the template folder itself.
            sr = New StreamReader(FolderBrowserDialog1.SelectedPath & "\Report.htm")
            Try
                tbuffer = sr.ReadToEnd
            Finally
                sr.Close()
            End Try
            'Find and replace the fields of the document
            Me.FindReplace(FolderBrowserDialog1.SelectedPath)

            'Compose the final report
            Dim sw As StreamWriter
            ' This overwrites the copied template with the filled text, and StreamWriter writes it
            ' as UTF-8.
            sw = New StreamWriter(FolderBrowserDialog1.SelectedPath & "\Report.htm")
            Try
                sw.Write(tbuffer)
            Finally
                sw.Close()
            End Try

            'Display the final report
            Shell("explorer """ & FolderBrowserDialog1.SelectedPath & "\Report.htm""", vbNormalFocus)
        End If

    End Sub

    ' Copy a directory and its contents to a new location.
    ' Copied from http://msdn2.microsoft.com/en-us/library/bb762914.aspx

    ' Create a New destination folder
    ' Create all of the directories And files.
    Private Sub CopyDirectory(ByVal src As String, _
        ByVal dst As String)

        ' Be sure dst ends In a directory separator.
        If dst.Chars(dst.Length - 1) <> Path.DirectorySeparatorChar Then
            dst &= Path.DirectorySeparatorChar
        End If

        ' If the destination directory doesn't exist, create it.
        If Not Directory.Exists(dst) Then
            Directory.CreateDirectory(dst)
        End If

        ' Now Call CopyDirectory recursively.
        For Each dirName As String In Directory.GetFileSystemEntries(src)

            ' Is this entry a file Or a directory?
            If Directory.Exists(dirName) Then
                ' It's a directory.
                CopyDirectory(dirName, dst & Path.GetFileName(dirName))
            Else
                ' It's a file.
                File.Copy(dirName, dst & Path.GetFileName(dirName), True)
            End If
        Next
    End Sub


    Public Sub FindReplace(ByVal path As String)
        Dim tval As Object

        ProgressBar.Visible = True
        lblProg.Text = ""
        lblProg.Visible = True

        For Each objI As Object In pDataCollection
            Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objI)
            ' The bar restarts for each data object, so it shows progress through one object's
            ' properties rather than through the whole collection.
            ProgressBar.Maximum = Props.Count
            ProgressBar.Value = 0
            lblProg.Text = "Writting ... " & objI.GetType.Name
            Dim CP As Integer = 0
            For Each PropI As PropertyDescriptor In Props
                Dim tstring As String

                CP += 1

                ProgressBar.Value = CP
                tstring = objI.GetType.FullName & "." & PropI.Name

                If PropI.PropertyType Is GetType(Drawing.Image) Then
                    Dim TheImage As Drawing.Image = CType((PropI.GetValue(objI)), Drawing.Image)
                    If TheImage IsNot Nothing Then
                        ' The file is named after the key, as key.png beside Report.htm. A Nothing
                        ' image writes no file and leaves the key text in the template untouched.
                        TheImage.Save(path & "\" & tstring & ".png", Drawing.Imaging.ImageFormat.Png)
                    End If
                ElseIf PropI.PropertyType Is GetType(CsvData) Then
                    Dim thedata As CsvData
                    thedata = CType((PropI.GetValue(objI)), CsvData)
                    If thedata IsNot Nothing Then
                        Dim bufferCsv As String
                        bufferCsv = thedata.Data
                        Dim sw As StreamWriter
                        sw = New StreamWriter(path & "\" & tstring & ".csv")
                        Try
                            sw.Write(bufferCsv)
                        Finally
                            sw.Close()
                        End Try
                    End If
                Else

                    tval = PropI.GetValue(objI)

                    If tval Is Nothing Then
                        ' String.Replace changes every occurrence, case-sensitively, so a key that
                        ' begins a longer key (for example properties X and XY) would also alter
                        ' the longer one.
                        tbuffer = tbuffer.Replace(tstring, "")
                    Else
                        tbuffer = tbuffer.Replace(tstring, tval.ToString)
                    End If

                End If
            Next
        Next
        ProgressBar.Visible = False
        lblProg.Visible = False
    End Sub
End Class

#Region "Data"
Public Class ReportFinishData

    ''' <summary>
    ''' CreationDate returns Now on each read, so the report shows the moment FindReplace reads it,
    ''' formatted in the current culture.
    ''' </summary>
    Public ReadOnly Property CreationDate() As Date
        Get
            Return Now
        End Get
    End Property
End Class
#End Region
