Option Strict On
Option Explicit On

Imports System.IO

Public Class FirmwareManager

    Private _currentNiosVer As Double
    Private _currentNiosRev As Integer = 0
    Private _currentFWVer As Double
    Private _desiredFWVer As Double
    Private _cpuType As Integer
    Private _finalFWFile As String = Nothing
    Private _desFWFile As String = Nothing
    ''' <summary>
    ''' Keys are versions parsed from file names, values are full paths in the Updates\Firmware
    ''' folder.
    ''' </summary>
    Private _fwList As New Dictionary(Of Double, String)

    ''' <summary>
    ''' These values are compared with CpuType and also passed to BuildOptions as the filter mode.
    ''' </summary>
    Const WPC2010 As Integer = 3
    Const WPC2020 As Integer = 4
    Const WPC2030 As Integer = 5
    Const WPC2040_CPU_V13_OR_LOWER As Integer = 6
    Const WPC2040_CPU_V14_OR_HIGHER As Integer = 7

    Const UNKNOWN_VERSION As String = "Unknown Version"

#Region " Properties "

    Public Property DesiredFWFile() As String
        Get
            Return _desFWFile
        End Get
        Set(ByVal value As String)
            ' FinalFWFile stays Nothing until CheckFirmwareCompatibility runs again for the new
            ' file.
            _desFWFile = value
            ' internal final files name gets reset
            _finalFWFile = Nothing
        End Set
    End Property

    Public Property FinalFWFile() As String
        Get
            Return _finalFWFile
        End Get
        Set(ByVal value As String)
            _finalFWFile = value
        End Set
    End Property

    Public Property CpuType() As Integer
        Get
            Return _cpuType
        End Get
        Set(ByVal value As Integer)
            _cpuType = value
        End Set
    End Property

    Public Property CurrentNiosRevision() As Integer
        Get
            Return _currentNiosRev
        End Get
        Set(ByVal value As Integer)
            _currentNiosRev = value
        End Set
    End Property

    Public Property CurrentNiosVersion() As Double
        Get
            Return _currentNiosVer
        End Get
        Set(ByVal value As Double)
            ' The label appends _currentNiosRev, so CurrentNiosRevision must be set before this
            ' property, e.g. 1.3 with revision 5 shows "1.3.05".
            _currentNiosVer = value
            ' display in GUI
            lblCPUVersion.Text = value.ToString() & "." & String.Format("{0,2:00}", _currentNiosRev)
        End Set
    End Property

    Public Property DesiredFWVersion() As Double
        Get
            Return _desiredFWVer
        End Get
        Set(ByVal value As Double)
            _desiredFWVer = value
            ' display in GUI
            lblFWVersionDesired.Text = String.Format("{0:f4}", value)
        End Set
    End Property

    Public Property CurrentFWVersion() As Double
        Get
            Return _currentFWVer
        End Get
        Set(ByVal value As Double)
            _currentFWVer = value
            ' display in GUI
            lblFWVersionCurrent.Text = value.ToString()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Called from the wizard in order to check wether a firmware update is necessary
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckFirmwareCompatibility()

        ' firmware update is not necessary
        _finalFWFile = _desFWFile

        ' ****************************************
        ' * We simply check for conditions where *
        ' * a firmware update is really needed.  *
        ' ****************************************

        ' ***** CPU VERSION 2 (WPC2040) *****
        If _currentNiosVer >= 1.4 Then

            ' user wants an older version on a 2040plus
            If _desiredFWVer < 31.23 Then

                ' force something else
                _finalFWFile = Nothing

                ' DESIRED FW ON 2040PLUS IS REALLY BAD, SHOW WARNING IMMIDIATELY

                lblWarning.Text = "Warning!" & Environment.NewLine & "The selected firmware has version " & _
                            _desiredFWVer.ToString() & "!" & Environment.NewLine & _
                            "Your controller hardware requires a firmware version >= 31.30!"

                ' The dialog has no control box, so only OK or Cancel close it. _finalFWFile stays
                ' Nothing unless OK picks a file.
                BuildOptions(WPC2040_CPU_V14_OR_HIGHER)

                ' open up form
                Me.ShowDialog()

            End If
            ' ***** CPU VERSION 1 (WPC2030/2020/2010) *****
        ElseIf _currentNiosVer < 1.4 Then
            ' 2030 or high 2040 ?
            If _cpuType >= WPC2020 Then
                ' user wants latest version for these cards ???
                If _desiredFWVer > 31.3 Then
                    ' see if version correct
                    Dim newver As String = _desiredFWVer.ToString()
                    ' From 31.42 on, the trailing 7 is expected at the fifth decimal, below that
                    ' at the fourth. Truncation drops anything further, so 31.35171 is cut to
                    ' 31.3517 and passes.
                    If _desiredFWVer >= 31.42 Then
                        ' normal case is Vxx.xxx0 --> remove last zero
                        If (newver.Length > 8) Then
                            newver = newver.Substring(0, 8)
                        End If
                    Else
                        ' normal case is Vxx.xxx --> remove last zero
                        If (newver.Length > 7) Then
                            newver = newver.Substring(0, 7)
                        End If
                    End If
                    ' VersioN bad ?
                    If (Not newver.EndsWith("7")) Then

                        ' force something else
                        _finalFWFile = Nothing

                        ' Prepare Display
                        lblWarning.Text = "Warning!" & Environment.NewLine & "This firmware may not be suitable for your controller!" & _
                                            Environment.NewLine & "Please choose a FW version that ends with 7 (e.g. V31.3517) instead!"

                        BuildOptions(WPC2040_CPU_V13_OR_LOWER)

                        ' open up form
                        Me.ShowDialog()

                    End If
                ElseIf _desiredFWVer <= 30.25 Then
                    ' force something else
                    _finalFWFile = Nothing

                    ' DESIRED NIOS ON 2040 V13 IS REALLY BAD, SHOW WARNING IMMIDIATELY

                    lblWarning.Text = "Warning!" & Environment.NewLine & "The selected firmware has version " & _
                                _desiredFWVer.ToString() & "!" & Environment.NewLine & _
                                "Your controller hardware requires a firmware version >= 30.25!"

                    BuildOptions(WPC2040_CPU_V13_OR_LOWER)

                    ' open up form
                    Me.ShowDialog()

                End If
            ElseIf _cpuType <= WPC2010 Then
                ' Every pre-1.4 CPU type below WPC2020 lands here, so the two branches together
                ' cover all integer types.
                If _desiredFWVer > 30 Then

                    ' This is probably the only case where the cpu does not have to be updated and the
                    ' user can select an FW version that the cpu cannot handle. This may happen when
                    ' special solutions are supported or when the firmware of a 2010/2020 has been
                    ' reverted to a prior version (for patch compatibility e.g.)

                    ' force something else
                    _finalFWFile = Nothing

                    ' Prepare Display
                    lblWarning.Text = "Warning!" & Environment.NewLine & "This firmware is not suitable for your controller!" & _
                                        Environment.NewLine & "Please choose a FW version for WPC2030 (e.g. V25.529) instead!"

                    BuildOptions(WPC2030)

                    ' open up form
                    Me.ShowDialog()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' builds a list of available fw options from the firmware folder
    ''' </summary>
    ''' <param name="mode"></param>
    ''' <remarks></remarks>
    Private Sub BuildOptions(ByVal mode As Integer)

        ' The folder is resolved relative to the application directory, not the working directory.
        Dim dirstr As String = My.Application.Info.DirectoryPath & "\" & "Updates" & "\" & "Firmware"
        Dim di As New System.IO.DirectoryInfo(dirstr)
        ' Get a reference to each file in that directory
        Dim fiArr As System.IO.FileInfo() = di.GetFiles()
        Dim fri As IO.FileInfo
        _fwList.Clear()
        'Abspeichern als Dictionary mit key:"dezimalzahl" und Wert: name
        For Each fri In fiArr

            Dim fw As Double = 0
            Dim name As String = ParseFWFilename(fri.Name)
            Dim success As Boolean

            ' get version for file and combine in dictionary
            success = Double.TryParse(name, fw)

            ' avoid doublettes in dictionary by incements of 1e-5 per doublette
            While (_fwList.ContainsKey(fw) = True)
                ' Duplicate versions are nudged up by 0.00001 until unique, e.g. a second 31.3517
                ' becomes 31.35171. The nudge lands in the fifth decimal, so the fourth-decimal
                ' check below still sees the same digit.
                fw += 0.00001
            End While

            ' only add if successfully parsed and version is known
            If success And name <> UNKNOWN_VERSION Then
                _fwList.Add(fw, fri.FullName)
            End If

        Next

        ' now put all available versions into cbox
        ' loop all files
        Dim items As New List(Of Double)

        For Each keyvalue As KeyValuePair(Of Double, String) In _fwList
            ' add to box if nios supports it
            Select Case mode

                Case WPC2030
                    If keyvalue.Key < 30 Then
                        items.Add(keyvalue.Key)
                    End If
                Case WPC2040_CPU_V14_OR_HIGHER
                    If keyvalue.Key >= 31.23 Then
                        items.Add(keyvalue.Key)
                    End If
                Case WPC2040_CPU_V13_OR_LOWER

                    Dim data() As String = keyvalue.Key.ToString().Split(New Char() {"."c})
                    Dim subSubRevision As Integer = -1

                    If data.Length > 1 AndAlso data(1).Length >= 4 Then
                        Try
                            ' The fourth decimal digit of the key decides acceptance, e.g. 31.3517
                            ' splits into "31" and "3517" and yields 7. Shorter fractions leave
                            ' -1, which never matches.
                            subSubRevision = Convert.ToInt32(data(1).Substring(3, 1))
                        Catch ex As Exception
                            ' -2 can never equal 7, so an unreadable digit leaves only the range
                            ' test below to admit the file.
                            subSubRevision = -2
                        End Try

                    End If

                    ' Versions strictly between 30.25 and 31.3 are accepted without the digit-7
                    ' rule.
                    If (keyvalue.Key < 31.3 And keyvalue.Key > 30.25) Then
                        items.Add(keyvalue.Key)
                    ElseIf (subSubRevision = 7) Then
                        items.Add(keyvalue.Key)
                    End If


            End Select

        Next

        ' reset
        If (items.Count > 0) Then

            ' The list holds the Double keys themselves, so SelectedItem reads back as an exact
            ' dictionary key in btnOK_Click.
            cbFWOptions.DataSource = items
            ' Preselects the last entry in the order items were collected from _fwList.
            cbFWOptions.SelectedIndex = cbFWOptions.Items.Count - 1
            cbFWOptions.Refresh()

            rbRecommended.Text = "Download FW version"
            cbFWOptions.Visible = True
        Else
            'Ausgabe Hinweis Keine FW
            rbRecommended.Text = "Please contact Vallerix for an appropriate Firmware"
            ' With no list shown, SelectedItem is Nothing and the lookup in btnOK_Click finds no
            ' file.
            cbFWOptions.Visible = False

        End If


    End Sub

    ''' <summary>
    ''' Parses the name of the given fw file and retuns the fw version as string
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ParseFWFilename(ByVal name As String) As String

        Dim start As Integer = name.IndexOf("_V")
        Dim final As Integer

        ' file does not contain version
        If start = -1 Then
            Return UNKNOWN_VERSION
        End If

        start += 2

        final = name.IndexOf("_", start)

        If final = -1 Then
            final = name.IndexOf(".", start)
        End If

        ' A name like "x_V313517_y.bin" yields "313517" and becomes "31.3517". Without a later
        ' "_", the text runs up to the next ".", e.g. "x_V25529.bin" gives "25.529".
        Return name.Substring(start, final - start).Insert(2, ".")

    End Function

#Region " Button Clicks "

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If Not rbNotRecommended.Checked And Not rbRecommended.Checked Then
            MsgBox("Please select one of the options!")
        Else
            If rbRecommended.Checked Then
                ' use dictionary to get proper filename for: 
                'rbRecommended ' Select from dictionary 
                Dim result As Boolean

                Dim fn As String = Nothing
                ' find file from dictionary
                result = _fwList.TryGetValue(CDbl(cbFWOptions.SelectedItem), fn)

                ' if dictionary entry found, set final file accordingly
                If (result = True) Then
                    _finalFWFile = fn
                End If

            Else
                ' The originally chosen file goes through unchanged despite the warning.
                _finalFWFile = _desFWFile
            End If

            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Nothing in FinalFWFile tells the caller that no download should happen.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' set flag
        _finalFWFile = Nothing

        ' close this window
        Me.Close()
    End Sub

#End Region

End Class
