' Refreshes an axis status panel on each dispatch tick. One driver call fills position, velocity,
' following error and their units for the X, Y, Z, R, D, E, M11 and M12 axes. Each axis row in
' pnlMain is shown only while its position unit is non-empty, and rows that come back are moved
' into a fixed order before their value labels and motor-name captions are written. A flag read
' once per pass decides whether the uncompensated X, Y, Z and R positions are written and whether
' their columns exist in the rows, header and separator. A static flag skips a tick that starts
' while another is still running, and the plot service is looked up once and then cached.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Drawing
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Wizzard
Imports Vallerix.BrileLin.Driver.Devices
Imports System.Windows.Forms
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer
Imports Vallerix.Cmm.Support.Toolbox.Plot

Partial Public Class ToolBoxAxesStatus
    Inherits Services.ServiceUI

#Region "membervariables and properties"

    ' Puts a returning axis row back in its place: header, separator, then the axes in the order
    ' of the refresh below.
    Private Sub RestoreRowOrder(ByVal row As Control)
        ' Counts how many rows that belong ahead of the returning row are in the panel right now,
        ' which gives the slot it must occupy.
        Dim index As Integer = 0
        ' Example: header, separator and flpX are present, flpY is absent, and flpZ returns. The
        ' count goes 1, 2, 3, stays at 3 for flpY and stops at flpZ, so flpZ gets index 3,
        ' directly after flpX.
        For Each c As Control In New Control() {flpHeader, flpSeparator, flpX, flpY, flpZ, flpR, flpD, flpE, flpM11, flpM12}
            ' The row is checked before it is counted, so the row itself, which is already in the
            ' panel after the Add call, does not shift its own index.
            If c Is row Then Exit For
            If pnlMain.Controls.Contains(c) Then index += 1
        Next
        ' A control that is not in the array gets an index equal to the number of listed controls
        ' present, which places it after all of them.
        pnlMain.Controls.SetChildIndex(row, index)
    End Sub

#End Region
#Region "controls"
#End Region
#Region "service implementations"
    ''' <summary>
    ''' Runs once per dispatch tick and rebuilds the whole panel state from a single driver read.
    ''' Layout changes come first, then values, then captions, then the uncompensated columns.
    ''' </summary>
    Public Overrides Sub Service_OnDispatchThread()
        ' Keeps its value between calls, unlike the other locals, and serves as the re-entry guard
        ' below.
        Static m_bProcessingRunning As Boolean

        ' Plain locals start at 0 on every call, so values never carry over from an earlier pass.
        Dim CurrentPositionX As Double
        Dim CurrentVelocityX As Double
        Dim CurrentFollowingErrorX As Double
        Dim CurrentPositionY As Double
        Dim CurrentVelocityY As Double
        Dim CurrentFollowingErrorY As Double

        Dim CurrentPositionZ As Double
        Dim CurrentVelocityZ As Double
        Dim CurrentFollowingErrorZ As Double

        Dim CurrentPositionR As Double
        Dim CurrentVelocityR As Double
        Dim CurrentFollowingErrorR As Double

        Dim CurrentPositionD As Double
        Dim CurrentVelocityD As Double
        Dim CurrentFollowingErrorD As Double

        Dim CurrentPositionE As Double
        Dim CurrentVelocityE As Double
        Dim CurrentFollowingErrorE As Double

        Dim CurrentPositionM11 As Double
        Dim CurrentVelocityM11 As Double
        Dim CurrentFollowingErrorM11 As Double

        Dim CurrentPositionM12 As Double
        Dim CurrentVelocityM12 As Double
        Dim CurrentFollowingErrorM12 As Double

        Dim CurrentPositionUncompX As Double
        Dim CurrentPositionUncompY As Double
        Dim CurrentPositionUncompZ As Double
        Dim CurrentPositionUncompR As Double

        ' If an earlier pass has not finished, this tick is dropped rather than queued, so the
        ' next tick shows fresh values anyway.
        If (m_bProcessingRunning) Then
            Exit Sub
        End If
        m_bProcessingRunning = True

        'get status from cmc drive
        Try
            ' Read once so that the label writes and the column adds or removes below all follow
            ' the same value during this pass.
            Dim bCorrectedPositionBuffer As Boolean = TalkCmc.Options.CAA.EnabledBuffered

            ' An axis whose unit is still empty after the driver call is treated as absent, both
            ' for row visibility and for the label writes.
            Dim strCurrentUnitX As String = ""
            Dim strCurrentUnitY As String = ""
            Dim strCurrentUnitZ As String = ""
            Dim strCurrentUnitR As String = ""
            Dim strCurrentUnitD As String = ""
            Dim strCurrentUnitE As String = ""
            Dim strCurrentUnitM11 As String = ""
            Dim strCurrentUnitM12 As String = ""

            Dim strCurrentFollowingErrorUnitX As String = ""
            Dim strCurrentFollowingErrorUnitY As String = ""
            Dim strCurrentFollowingErrorUnitZ As String = ""
            Dim strCurrentFollowingErrorUnitR As String = ""
            Dim strCurrentFollowingErrorUnitD As String = ""
            Dim strCurrentFollowingErrorUnitE As String = ""
            Dim strCurrentFollowingErrorUnitM11 As String = ""
            Dim strCurrentFollowingErrorUnitM12 As String = ""

            Dim strCurrentVelocityUnitX As String = ""
            Dim strCurrentVelocityUnitY As String = ""
            Dim strCurrentVelocityUnitZ As String = ""
            Dim strCurrentVelocityUnitR As String = ""
            Dim strCurrentVelocityUnitD As String = ""
            Dim strCurrentVelocityUnitE As String = ""
            Dim strCurrentVelocityUnitM11 As String = ""
            Dim strCurrentVelocityUnitM12 As String = ""


            ' The code relies on this one call to fill every local above. Positions and units come
            ' first, then the uncompensated X, Y, Z and R positions, then velocities and following
            ' errors, each followed by its units.
            TalkCmc.GetPositionVelocityFEWithUnits(CurrentPositionX, CurrentPositionY, CurrentPositionZ, CurrentPositionR,
                CurrentPositionD, CurrentPositionE, CurrentPositionUncompX, CurrentPositionUncompY,
                CurrentPositionUncompZ, CurrentPositionUncompR, strCurrentUnitX, strCurrentUnitY,
                strCurrentUnitZ, strCurrentUnitR, strCurrentUnitD, strCurrentUnitE,
                CurrentPositionM11, strCurrentUnitM11, CurrentPositionM12, strCurrentUnitM12,
                CurrentVelocityX, CurrentVelocityY, CurrentVelocityZ, CurrentVelocityR, CurrentVelocityD,
                CurrentVelocityE, strCurrentVelocityUnitX, strCurrentVelocityUnitY, strCurrentVelocityUnitZ,
                strCurrentVelocityUnitR, strCurrentVelocityUnitD, strCurrentVelocityUnitE,
                CurrentVelocityM11, strCurrentVelocityUnitM11, CurrentVelocityM12, strCurrentVelocityUnitM12,
                CurrentFollowingErrorX, CurrentFollowingErrorY, CurrentFollowingErrorZ, CurrentFollowingErrorR,
                CurrentFollowingErrorD, CurrentFollowingErrorE, strCurrentFollowingErrorUnitX, strCurrentFollowingErrorUnitY,
                strCurrentFollowingErrorUnitZ, strCurrentFollowingErrorUnitR, strCurrentFollowingErrorUnitD,
                strCurrentFollowingErrorUnitE, CurrentFollowingErrorM11, strCurrentFollowingErrorUnitM11,
                CurrentFollowingErrorM12, strCurrentFollowingErrorUnitM12)

            ' Row visibility depends on the position unit alone. An empty unit removes the row and
            ' a non-empty one puts it back. Controls.Add appends, so a returning row is then moved
            ' back to its place in axis order. The Contains checks keep each pass from touching the
            ' layout when nothing changed.
            If strCurrentUnitX = "" And pnlMain.Controls.Contains(flpX) Then
                pnlMain.Controls.Remove(flpX)
            ElseIf Not strCurrentUnitX = "" And Not pnlMain.Controls.Contains(flpX) Then
                pnlMain.Controls.Add(flpX)
                RestoreRowOrder(flpX)
            End If
            If strCurrentUnitY = "" And pnlMain.Controls.Contains(flpY) Then
                pnlMain.Controls.Remove(flpY)
            ElseIf Not strCurrentUnitY = "" And Not pnlMain.Controls.Contains(flpY) Then
                pnlMain.Controls.Add(flpY)
                RestoreRowOrder(flpY)
            End If
            If strCurrentUnitZ = "" And pnlMain.Controls.Contains(flpZ) Then
                pnlMain.Controls.Remove(flpZ)
            ElseIf Not strCurrentUnitZ = "" And Not pnlMain.Controls.Contains(flpZ) Then
                pnlMain.Controls.Add(flpZ)
                RestoreRowOrder(flpZ)
            End If
            If strCurrentUnitR = "" And pnlMain.Controls.Contains(flpR) Then
                pnlMain.Controls.Remove(flpR)
            ElseIf Not strCurrentUnitR = "" And Not pnlMain.Controls.Contains(flpR) Then
                pnlMain.Controls.Add(flpR)
                RestoreRowOrder(flpR)
            End If
            If strCurrentUnitD = "" And pnlMain.Controls.Contains(flpD) Then
                pnlMain.Controls.Remove(flpD)
            ElseIf Not strCurrentUnitD = "" And Not pnlMain.Controls.Contains(flpD) Then
                pnlMain.Controls.Add(flpD)
                RestoreRowOrder(flpD)
            End If
            If strCurrentUnitE = "" And pnlMain.Controls.Contains(flpE) Then
                pnlMain.Controls.Remove(flpE)
            ElseIf Not strCurrentUnitE = "" And Not pnlMain.Controls.Contains(flpE) Then
                pnlMain.Controls.Add(flpE)
                RestoreRowOrder(flpE)
            End If
            If strCurrentUnitM11 = "" And pnlMain.Controls.Contains(flpM11) Then
                pnlMain.Controls.Remove(flpM11)
            ElseIf Not strCurrentUnitM11 = "" And Not pnlMain.Controls.Contains(flpM11) Then
                pnlMain.Controls.Add(flpM11)
                RestoreRowOrder(flpM11)
            End If
            If strCurrentUnitM12 = "" And pnlMain.Controls.Contains(flpM12) Then
                pnlMain.Controls.Remove(flpM12)
            ElseIf Not strCurrentUnitM12 = "" And Not pnlMain.Controls.Contains(flpM12) Then
                pnlMain.Controls.Add(flpM12)
                RestoreRowOrder(flpM12)
            End If

            ' Labels are written only for axes that have a unit. A removed row keeps its last
            ' text, and that text is overwritten on the first pass after the row returns.
            If strCurrentUnitX <> "" Then
                LabelApX.Text = Format(CurrentPositionX, formatPosition)
                LabelApXu.Text = strCurrentUnitX
                LabelVx.Text = Format(CurrentVelocityX, formatVelocity)
                LabelVXu.Text = strCurrentVelocityUnitX
                LabelFeX.Text = Format(CurrentFollowingErrorX, formatFollowingError)
                LabelFeXu.Text = strCurrentFollowingErrorUnitX
                ' Only X, Y, Z and R have an uncompensated position. Those labels are written only
                ' while the flag is set, which is also when their columns are added below.
                If (bCorrectedPositionBuffer) Then
                    LabelApXuncomp.Text = Format(CurrentPositionUncompX, formatPosition)

                    LabelApXu2.Text = strCurrentUnitX
                End If
            End If
            If strCurrentUnitY <> "" Then
                LabelApY.Text = Format(CurrentPositionY, formatPosition)
                LabelApYu.Text = strCurrentUnitY
                LabelVy.Text = Format(CurrentVelocityY, formatVelocity)
                LabelVYu.Text = strCurrentVelocityUnitY
                LabelFeY.Text = Format(CurrentFollowingErrorY, formatFollowingError)
                LabelFeYu.Text = strCurrentFollowingErrorUnitY
                If (bCorrectedPositionBuffer) Then
                    LabelApYuncomp.Text = Format(CurrentPositionUncompY, formatPosition)

                    LabelApYu2.Text = strCurrentUnitY
                End If
            End If
            If strCurrentUnitZ <> "" Then
                LabelApZ.Text = Format(CurrentPositionZ, formatPosition)
                LabelApZu.Text = strCurrentUnitZ
                LabelVz.Text = Format(CurrentVelocityZ, formatVelocity)
                LabelVZu.Text = strCurrentVelocityUnitZ
                LabelFeZ.Text = Format(CurrentFollowingErrorZ, formatFollowingError)
                LabelFeZu.Text = strCurrentFollowingErrorUnitZ
                If (bCorrectedPositionBuffer) Then
                    LabelApZuncomp.Text = Format(CurrentPositionUncompZ, formatPosition)

                    LabelApZu2.Text = strCurrentUnitZ
                End If
            End If
            If strCurrentUnitR <> "" Then
                LabelApR.Text = Format(CurrentPositionR, formatPosition)
                LabelApRu.Text = strCurrentUnitR
                LabelVr.Text = Format(CurrentVelocityR, formatVelocity)
                LabelVRu.Text = strCurrentVelocityUnitR
                LabelFeR.Text = Format(CurrentFollowingErrorR, formatFollowingError)
                LabelFeRu.Text = strCurrentFollowingErrorUnitR
                If (bCorrectedPositionBuffer) Then
                    LabelApRuncomp.Text = Format(CurrentPositionUncompR, formatPosition)
                    LabelApRu2.Text = strCurrentUnitR
                End If
            End If
            ' D, E, M11 and M12 have no uncompensated column, so only position, velocity and
            ' following error are written for them.
            If strCurrentUnitD <> "" Then
                LabelApD.Text = Format(CurrentPositionD, formatPosition)
                LabelApDu.Text = strCurrentUnitD
                LabelVd.Text = Format(CurrentVelocityD, formatVelocity)
                LabelVDu.Text = strCurrentVelocityUnitD
                LabelFeD.Text = Format(CurrentFollowingErrorD, formatFollowingError)
                LabelFeDu.Text = strCurrentFollowingErrorUnitD
            End If
            If strCurrentUnitE <> "" Then
                LabelApE.Text = Format(CurrentPositionE, formatPosition)
                LabelApEu.Text = strCurrentUnitE
                LabelVe.Text = Format(CurrentVelocityE, formatVelocity)
                LabelVEu.Text = strCurrentVelocityUnitE
                LabelFeE.Text = Format(CurrentFollowingErrorE, formatFollowingError)
                LabelFeEu.Text = strCurrentFollowingErrorUnitE
            End If
            If strCurrentUnitM11 <> "" Then
                LabelApM11.Text = Format(CurrentPositionM11, formatPosition)
                LabelApM11u.Text = strCurrentUnitM11
                LabelVm11.Text = Format(CurrentVelocityM11, formatVelocity)
                LabelVm11u.Text = strCurrentVelocityUnitM11
                LabelFeM11.Text = Format(CurrentFollowingErrorM11, formatFollowingError)
                LabelFeM11u.Text = strCurrentFollowingErrorUnitM11
            End If
            If strCurrentUnitM12 <> "" Then
                LabelApM12.Text = Format(CurrentPositionM12, formatPosition)
                LabelApM12u.Text = strCurrentUnitM12
                LabelVm12.Text = Format(CurrentVelocityM12, formatVelocity)
                LabelVm12u.Text = strCurrentVelocityUnitM12
                LabelFeM12.Text = Format(CurrentFollowingErrorM12, formatFollowingError)
                LabelFeM12u.Text = strCurrentFollowingErrorUnitM12
            End If


            ' Each caption is compared before it is assigned, so the label is written only when
            ' the motor name differs from what it already shows.
            If strCurrentUnitX <> "" Then
                ' X, Y, Z and R index Motors without a ContainsKey check, so this code expects a
                ' non-empty unit to mean the motor entry is present.
                If LabelApXn.Text <> TalkCmc.Motors(CmcMotors.X).Name + ":" Then
                    LabelApXn.Text = TalkCmc.Motors(CmcMotors.X).Name + ":"
                End If
            End If
            If strCurrentUnitY <> "" Then
                If LabelApYn.Text <> TalkCmc.Motors(CmcMotors.Y).Name + ":" Then
                    LabelApYn.Text = TalkCmc.Motors(CmcMotors.Y).Name + ":"
                End If
            End If
            If strCurrentUnitZ <> "" Then
                If LabelApZn.Text <> TalkCmc.Motors(CmcMotors.Z).Name + ":" Then
                    LabelApZn.Text = TalkCmc.Motors(CmcMotors.Z).Name + ":"
                End If
            End If
            If strCurrentUnitR <> "" Then
                If LabelApRn.Text <> TalkCmc.Motors(CmcMotors.R).Name + ":" Then
                    LabelApRn.Text = TalkCmc.Motors(CmcMotors.R).Name + ":"
                End If
            End If
            If strCurrentUnitD <> "" Then
                ' The D row can show either the D motor or the W motor. When both keys exist, the
                ' W name is written last and is what stays on screen.
                If TalkCmc.Motors.ContainsKey(CmcMotors.D) Then
                    If LabelApDn.Text <> TalkCmc.Motors(CmcMotors.D).Name + ":" Then
                        LabelApDn.Text = TalkCmc.Motors(CmcMotors.D).Name + ":"
                    End If
                End If
                If TalkCmc.Motors.ContainsKey(CmcMotors.W) Then
                    If LabelApDn.Text <> TalkCmc.Motors(CmcMotors.W).Name + ":" Then
                        LabelApDn.Text = TalkCmc.Motors(CmcMotors.W).Name + ":"
                    End If
                End If
            End If
            If strCurrentUnitE <> "" Then
                ' The E row follows the same pattern with the E and A motors. When both keys
                ' exist, the A name wins.
                If TalkCmc.Motors.ContainsKey(CmcMotors.E) Then
                    If LabelApEn.Text <> TalkCmc.Motors(CmcMotors.E).Name + ":" Then
                        LabelApEn.Text = TalkCmc.Motors(CmcMotors.E).Name + ":"
                    End If
                End If
                If TalkCmc.Motors.ContainsKey(CmcMotors.A) Then
                    If LabelApEn.Text <> TalkCmc.Motors(CmcMotors.A).Name + ":" Then
                        LabelApEn.Text = TalkCmc.Motors(CmcMotors.A).Name + ":"
                    End If
                End If
            End If
            ' The M11 and M12 captions are refreshed only for controller CPU types at or above
            ' TURBO1. On lower types those rows still get values, but their captions are left as
            ' they were.
            If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                If strCurrentUnitM11 <> "" Then
                    If TalkCmc.Motors.ContainsKey(CmcMotors.M11) Then
                        If LabelApM11n.Text <> TalkCmc.Motors(CmcMotors.M11).Name + ":" Then
                            LabelApM11n.Text = TalkCmc.Motors(CmcMotors.M11).Name + ":"
                        End If
                    End If
                End If
                If strCurrentUnitM12 <> "" Then
                    If TalkCmc.Motors.ContainsKey(CmcMotors.M12) Then
                        If LabelApM12n.Text <> TalkCmc.Motors(CmcMotors.M12).Name + ":" Then
                            LabelApM12n.Text = TalkCmc.Motors(CmcMotors.M12).Name + ":"
                        End If
                    End If
                End If
            End If

            ' Each uncompensated column is added to every row and also to the header and
            ' separator, which keeps the columns aligned. Controls.Add appends, so the column
            ' lands at the end of each row.
            If (bCorrectedPositionBuffer) Then
                ' This runs even for rows currently removed from pnlMain, so a row that returns
                ' later already has the right columns. The Contains checks make repeated passes
                ' no-ops.
                If Not flpX.Controls.Contains(flpXPosUncomp) Then
                    flpX.Controls.Add(flpXPosUncomp)
                End If
                If Not flpY.Controls.Contains(flpYPosUncomp) Then
                    flpY.Controls.Add(flpYPosUncomp)
                End If
                If Not flpZ.Controls.Contains(flpZPosUncomp) Then
                    flpZ.Controls.Add(flpZPosUncomp)
                End If
                If Not flpR.Controls.Contains(flpRPosUncomp) Then
                    flpR.Controls.Add(flpRPosUncomp)
                End If
                If Not flpHeader.Controls.Contains(LabelPositionUncomp) Then
                    flpHeader.Controls.Add(LabelPositionUncomp)
                End If
                If Not flpSeparator.Controls.Contains(LabelSeparatorPositionUncomp) Then
                    flpSeparator.Controls.Add(LabelSeparatorPositionUncomp)
                End If

            Else
                ' Removing a column mirrors the add branch exactly, so turning the flag off and
                ' back on restores the same layout.
                If flpX.Controls.Contains(flpXPosUncomp) Then
                    flpX.Controls.Remove(flpXPosUncomp)
                End If
                If flpY.Controls.Contains(flpYPosUncomp) Then
                    flpY.Controls.Remove(flpYPosUncomp)
                End If
                If flpZ.Controls.Contains(flpZPosUncomp) Then
                    flpZ.Controls.Remove(flpZPosUncomp)
                End If
                If flpR.Controls.Contains(flpRPosUncomp) Then
                    flpR.Controls.Remove(flpRPosUncomp)
                End If
                If flpHeader.Controls.Contains(LabelPositionUncomp) Then
                    flpHeader.Controls.Remove(LabelPositionUncomp)
                End If
                If flpSeparator.Controls.Contains(LabelSeparatorPositionUncomp) Then
                    flpSeparator.Controls.Remove(LabelSeparatorPositionUncomp)
                End If

            End If

        Catch EX As System.Exception
            'if an error occured reset the flag and forward error
            m_bProcessingRunning = False
            ' The flag is cleared before rethrowing. Without that, the guard above would skip
            ' every later tick and the panel would stop updating.
            Throw EX
        End Try
        ' Normal exit clears the flag so that the next tick can run.
        m_bProcessingRunning = False
    End Sub
    ''' <summary>
    ''' The tick interval comes from the application settings rather than a constant, so it can be
    ''' changed without touching this code.
    ''' </summary>
    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property
    ''' <summary>
    ''' A fixed priority of 2 is reported for this service.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 2
        End Get
    End Property
    ''' <summary>
    ''' Returns the same settings instance that supplies the dispatch interval above.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property
#End Region
#Region "serviceUI implementations"
    ''' <summary>
    ''' Looks up the running plot service on first use and caches it in _plot. If the lookup yields
    ''' Nothing, nothing is cached and the next access tries again.
    ''' </summary>
    Protected ReadOnly Property Plot() As ToolBoxPlot
        Get
            If Not _plot Is Nothing Then Return _plot
            _plot = Service_GetRunningService(GetType(ToolBoxPlot))
            Return _plot
        End Get
    End Property

#End Region

End Class
