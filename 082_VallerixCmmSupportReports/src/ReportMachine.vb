' Builds the machine report. A run switches the controller to emergency mode, copies six CNC and
' rotary maxima from TalkCmc properties into one ReportMachineData, and lists that object's
' properties in ldata. Clicks and OnDoJob share the click handler and its in-work flag. The data
' object is added once to the inherited data collection.
Imports System.ComponentModel

Public Class ReportMachine
    Inherits RepContent
    Public Shared ClassKey As Integer = 3
    ''' <summary>
    ''' Reused across runs, so the collection entry always reflects the latest read.
    ''' </summary>
    Private pData As New ReportMachineData

    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Data Machine"
        End Get
    End Property

    Protected Overrides Sub OnDataCollectionChanged()
        ' The Contains check stops duplicate entries when the collection changes again.
        If Not pDataCollection.Contains(pData) Then pDataCollection.Add(pData)
    End Sub

    Public Overrides Sub OnDoJob()
        ' Calls the click handler so a job run meets the same in-work guard as a click.
        ButtonStart_Click(Me.ButtonStart, System.EventArgs.Empty)
    End Sub

    Private Sub ButtonStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonStart.Click
        ' A per-instance flag blocks a nested run; Finally clears it even when a read throws.
        Static sInWork As Boolean

        'Proceed?
        If sInWork Then Return
        sInWork = True

        Try
            Cursor.Current = Cursors.AppStarting
            ButtonStart.Enabled = False

            ChangeEmergencyMode()

            ' Values come from TalkCmc properties rather than SendQuery, read after the mode
            ' switch above.
            pData.MaxPosVel = TalkCmc.Modes.CNC.PositioningVelocityMaximum
            pData.MaxPosAcc = TalkCmc.Modes.CNC.PositioningAccelerationMaximum
            pData.MaxMesVel = TalkCmc.Modes.CNC.MeasuringVelocityMaximum
            pData.MaxMesAcc = TalkCmc.Modes.CNC.MeasuringAccelerationMaximum
            pData.MaxPosRotVel = TalkCmc.Options.Rotary.CNCPositioningVelocityMaximum
            pData.MaxPosRotAcc = TalkCmc.Options.Rotary.CNCPositioningAccelerationMaximum

            ShowData()
        Catch ex As Cmm.Driver.Devices.Exception
            Throw ex
        Finally
            ButtonStart.Enabled = True
            Cursor.Current = Cursors.Default

            sInWork = False
        End Try
    End Sub

    Private Sub ShowData()
        Dim j As Integer
        Dim pdp As System.ComponentModel.PropertyDescriptor
        Dim pdc As System.ComponentModel.PropertyDescriptorCollection

        ldata.Text = ""
        ' These properties have plain getters, so values appear unrounded, unlike in the hardware
        ' report.
        pdc = TypeDescriptor.GetProperties(pData)
        For Each pdp In pdc
            j += 1
            ldata.Text &= pdp.Name & ": " & pdp.GetValue(pData) & vbNewLine
        Next
    End Sub

    Private Sub Report_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
        If Parent Is Nothing Then Exit Sub
        Exit Sub
    End Sub
    Private Sub ChangeEmergencyMode()
        TalkCmc.Mode = Cmm.Driver.Devices.CmcModes.Emergency
    End Sub
End Class
