Imports Vallerix.Cmm.Driver.Devices

''' <summary>
''' Home settings: speeds, offsets and post-moves of the homing run (X, Y, Z, R, M11 and M12). Load
''' reads them from the controller; each ValueChanged writes its value back.
''' </summary>
Partial Class WizzardHome

    ''' <summary>
    ''' Key returns this value; being Shared, it can also be read from the type without creating a
    ''' page.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_HOME_SETTINGS

    ''' <summary>
    ''' Set while Load fills the controls, so the values just read are not written back.
    ''' </summary>
    Private loading As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Home Settings"
        End Get
    End Property

    ''' <summary>
    ''' Reads every home setting from the controller into the controls: X, Y and Z from Modes.Home,
    ''' R from Options.Rotary, M11 and M12 from Options.AVBoard. Each assignment raises that
    ''' control's ValueChanged, which the loading flag turns into a no-op so nothing is written
    ''' back.
    ''' </summary>
    Public Overrides Sub Load()
        loading = True
        ' The Finally clears the flag even when a read or an assignment throws, for example a
        ' value outside a control's allowed range; a flag left set would make every later handler
        ' skip its write.
        Try
            With TalkCmc.Modes.Home
                ' Value takes a Decimal, so each controller value goes through CDec; if one
                ' throws, the controls after it keep their previous values.
                txtAcc.Value = CDec(.MaxAcc)
                txtVel.Value = CDec(.MaxSpeed)
                txtFastVel.Value = CDec(.MaxFastSpeed)
                nudOffsetX.Value = CDec(.OffsetX)
                nudOffsetY.Value = CDec(.OffsetY)
                nudOffsetZ.Value = CDec(.OffsetZ)
                nudPostMoveX.Value = CDec(.PostMoveX)
                nudPostMoveY.Value = CDec(.PostMoveY)
                nudPostMoveZ.Value = CDec(.PostMoveZ)
            End With
            ' The R axis home values are kept under the rotary option, not under Modes.Home.
            With TalkCmc.Options.Rotary
                txtRAcc.Value = CDec(.RotHomeAcc)
                txtRVel.Value = CDec(.RotHomeVel)
                txtRFastVel.Value = CDec(.RotHomeFastVel)
            End With
            ' M11 and M12 home values come from the AVBoard option.
            With TalkCmc.Options.AVBoard
                nudM11Acc.Value = CDec(.M11HomeAccelerationMaximum)
                nudM11Vel.Value = CDec(.M11HomeVelocityMaximum)
                nudM12Acc.Value = CDec(.M12HomeAccelerationMaximum)
                nudOffsetM11.Value = CDec(.M11Offset)
                nudOffsetM12.Value = CDec(.M12Offset)
                nudPostMoveM11.Value = CDec(.M11HomePostMove)
                nudPostMoveM12.Value = CDec(.M12HomePostMove)
            End With
        Finally
            loading = False
        End Try
    End Sub

    ''' <summary>
    ''' Each ValueChanged handler writes its one control straight to the matching controller
    ''' property, so an edit takes effect at once with no separate apply step; during Load the write
    ''' is skipped because the value just came from the controller.
    ''' </summary>
    Private Sub txtAcc_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAcc.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.MaxAcc = txtAcc.Value
    End Sub

    Private Sub txtVel_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtVel.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.MaxSpeed = txtVel.Value
    End Sub

    Private Sub txtFastVel_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFastVel.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.MaxFastSpeed = txtFastVel.Value
    End Sub

    Private Sub nudOffsetX_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOffsetX.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.OffsetX = nudOffsetX.Value
    End Sub

    Private Sub nudOffsetY_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOffsetY.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.OffsetY = nudOffsetY.Value
    End Sub

    Private Sub nudOffsetZ_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOffsetZ.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.OffsetZ = nudOffsetZ.Value
    End Sub

    Private Sub nudPostMoveX_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudPostMoveX.ValueChanged
        ' Axes are written one property at a time, so changing the X post move leaves Y and Z
        ' untouched.
        If Not loading Then TalkCmc.Modes.Home.PostMoveX = nudPostMoveX.Value
    End Sub

    Private Sub nudPostMoveY_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudPostMoveY.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.PostMoveY = nudPostMoveY.Value
    End Sub

    Private Sub nudPostMoveZ_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudPostMoveZ.ValueChanged
        If Not loading Then TalkCmc.Modes.Home.PostMoveZ = nudPostMoveZ.Value
    End Sub

    Private Sub txtRAcc_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRAcc.ValueChanged
        ' The rotary handlers write to Options.Rotary, the same place the second block of Load
        ' reads, so a later Load shows these values again.
        If Not loading Then TalkCmc.Options.Rotary.RotHomeAcc = txtRAcc.Value
    End Sub

    Private Sub txtRVel_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRVel.ValueChanged
        If Not loading Then TalkCmc.Options.Rotary.RotHomeVel = txtRVel.Value
    End Sub

    Private Sub txtRFastVel_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRFastVel.ValueChanged
        If Not loading Then TalkCmc.Options.Rotary.RotHomeFastVel = txtRFastVel.Value
    End Sub

    Private Sub nudM11Acc_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudM11Acc.ValueChanged
        ' The M11 and M12 handlers target Options.AVBoard, matching the third block of Load.
        If Not loading Then TalkCmc.Options.AVBoard.M11HomeAccelerationMaximum = nudM11Acc.Value
    End Sub

    Private Sub nudM11Vel_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudM11Vel.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M11HomeVelocityMaximum = nudM11Vel.Value
    End Sub

    Private Sub nudM12Acc_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudM12Acc.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M12HomeAccelerationMaximum = nudM12Acc.Value
    End Sub

    Private Sub nudOffsetM11_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOffsetM11.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M11Offset = nudOffsetM11.Value
    End Sub

    Private Sub nudOffsetM12_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOffsetM12.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M12Offset = nudOffsetM12.Value
    End Sub

    Private Sub nudPostMoveM11_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudPostMoveM11.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M11HomePostMove = nudPostMoveM11.Value
    End Sub

    Private Sub nudPostMoveM12_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudPostMoveM12.ValueChanged
        If Not loading Then TalkCmc.Options.AVBoard.M12HomePostMove = nudPostMoveM12.Value
    End Sub
End Class
