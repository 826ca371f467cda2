' Reads version and hardware details from the controller through TalkCmc and stores them as
' formatted strings in a ReportControllerData object, then lists them in a label. The click
' handler switches to emergency mode, fills each property, and then calls ShowData. The same data
' object is put into the inherited data collection, where ReportFinish.FindReplace later writes
' each property into the HTML report template.
Option Explicit On
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Services



Public Class ReportController
    Inherits RepContent

    'This enables us to skip handling the event if refresh is called whilst we are busy
    Private InRefreshInternal As Boolean
    ''' <summary>
    ''' Key returns this shared field rather than a constant, so assigning ClassKey at run time
    ''' changes Key for every instance.
    ''' </summary>
    Public Shared ClassKey As Integer = 2

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Data Controller"
        End Get
    End Property

    'report data
    Private pData As New ReportControllerData

    Protected Overrides Sub OnDataCollectionChanged()

        ' The Contains check keeps this single pData instance in the collection only once when the
        ' collection is set again, so FindReplace never walks it twice.
        If Not pDataCollection.Contains(pData) Then
            pDataCollection.Add(pData)
        End If

    End Sub

    ''' <summary>
    ''' Calls the click handler so automatic runs get the same re-entry guard and button
    ''' disabling as a user click, also while the button cannot be selected.
    ''' </summary>
    Public Overrides Sub OnDoJob()
        ButtonStart_Click(ButtonStart, EventArgs.Empty)
    End Sub

    Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click

        If InRefreshInternal Then
            Exit Sub
        End If

        ' The flag is cleared in the Finally block, so a failed query cannot leave it set and
        ' block every later refresh.
        InRefreshInternal = True

        Try
            Dim value As Double

            Try
                Cursor.Current = Cursors.AppStarting
                ButtonStart.Enabled = False

                'we must change to emergency mode for some communication
                ChangeEmergencyMode()

                pData.ControllerFirmware = TalkCmc.GetSoftwareVersionDate()
                pData.MC = TalkCmc.Controller.CpuVersion
                pData.CPU = TalkCmc.SoftwareVersionNios.ToString()

                'M2019 CPV_A1DES_GPIA2_IO_VER
                value = TalkCmc.Controller.SendQuery("M2019")
                pData.DAU = ((CLng(value) And &HC00000L) Mod &H3FFFFFL).ToString & "." & ((CLng(value) And &HF000L) Mod &HFFFL).ToString & "." & ((CLng(value) And &HF00L) Mod &HFFL).ToString & "." & (CLng(value) And &HFFL).ToString
                'M2033 DAU_OPT_VER
                value = TalkCmc.Controller.SendQuery("M2033")
                ' This uses the same shift-by-Mod scheme with three fields, so a raw &H2A05 gives
                ' "2.10.5".
                pData.OptBoard = ((CLng(value) And &HF000L) Mod &HFFFL).ToString & "." & ((CLng(value) And &HF00L) Mod &HFFL).ToString & "." & (CLng(value) And &HFFL).ToString
                'M2035 DAU_HW_REV
                value = TalkCmc.Controller.SendQuery("M2035")
                ' Only the low byte is kept, so a raw 261 (&H105) reports as "5".
                pData.HwRev = (CLng(value) And &HFFL).ToString
                'M1044 DAU_PRO_241
                value = TalkCmc.Controller.SendQuery("M1044")
                ' Only a reply of exactly 1 gives "False"; 0 or any other value gives "True". The
                ' result is stored as text, not as a Boolean.
                If value = 1 Then
                    'zero means true so the MCS-II pro detected
                    pData.ProBoardDetected = "False"
                Else
                    pData.ProBoardDetected = "True"
                End If

                ' ShowData is reached only when every query succeeded. After an exception the
                ' label keeps its old text, while pData may already hold some new values.
                ShowData()

            Catch ex As Vallerix.Cmm.Driver.Devices.Exception
                Throw ex

            End Try
        Finally
            'Cleanup code
            ButtonStart.Enabled = True
            Cursor.Current = Cursors.Default

            InRefreshInternal = False
        End Try
    End Sub

    Private Sub ShowData()
        Dim i As Integer
        ldata.Text = ""
        ' The label lists every public property of pData without naming any of them, so a new
        ' property appears automatically. A Nothing value concatenates as empty text.
        For Each PropI As System.ComponentModel.PropertyDescriptor In System.ComponentModel.TypeDescriptor.GetProperties(pData)
            i += 1
            ldata.Text &= PropI.Name & ": " & PropI.GetValue(pData) & vbNewLine
        Next PropI
    End Sub

    Private Sub Report_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        If Me.Parent Is Nothing Then
            Return
        End If
    End Sub

    Private Sub ChangeEmergencyMode()
        TalkCmc.Mode = CmcModes.Emergency
    End Sub

End Class

#Region "Data"
''' <summary>
''' FindReplace in ReportFinish looks for the text
''' Vallerix.Cmm.Support.Reports.ReportControllerData.CPU, and likewise for each property, so
''' renaming a property or this class changes which template field it fills.
''' </summary>
Public Class ReportControllerData
    ''' <summary>
    ''' Each field stays Nothing until the first refresh, and FindReplace then replaces its template
    ''' key with empty text.
    ''' </summary>
    Private pControllerFirmware As String
    Private pMC As String
    Private pCPU As String
    Private pDAU As String
    Private pOptBoard As String
    Private pHwRev As String
    Private pProBoardDetected As String

    Public Property ControllerFirmware() As String
        Get
            Return pControllerFirmware
        End Get
        Set(value As String)
            pControllerFirmware = value
        End Set
    End Property
    Public Property MC() As String
        Get
            Return pMC
        End Get
        Set(value As String)
            pMC = value
        End Set
    End Property
    Public Property CPU() As String
        Get
            Return pCPU
        End Get
        Set(value As String)
            pCPU = value
        End Set
    End Property
    Public Property DAU() As String
        Get
            Return pDAU
        End Get
        Set(value As String)
            pDAU = value
        End Set
    End Property
    Public Property OptBoard() As String
        Get
            Return pOptBoard
        End Get
        Set(value As String)
            pOptBoard = value
        End Set
    End Property
    Public Property HwRev() As String
        Get
            Return pHwRev
        End Get
        Set(value As String)
            pHwRev = value
        End Set
    End Property
    Public Property ProBoardDetected() As String
        Get
            Return pProBoardDetected
        End Get
        Set(value As String)
            pProBoardDetected = value
        End Set
    End Property

End Class

#End Region
