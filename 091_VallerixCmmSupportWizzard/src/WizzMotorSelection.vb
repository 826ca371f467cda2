' A user control that steps through the Cmc service's motors with back and next buttons. It keeps
' one selected motor and announces each change through MotorSelecting and MotorSelected. GoNext,
' GoBack and FindNext walk the motor enum between fMotor and lMotor, ask CanSelectMotor about each
' candidate, and hand the result to the SelectedAxis setter, which ignores any motor that fails
' the check. ChangeAxis is the only place where mSelMotor changes, the label is rewritten and the
' events fire. In combined mode the walks jump over group members so each group is one stop, and
' VisibleAxisTypes narrows which motors pass.
Imports System.ComponentModel
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services

Public Class WizzMotorSelection
    Public Event MotorSelected(ByVal axis As CmcAxes)
    Public Event MotorSelecting()

    ''' <summary>
    ''' Searches never step below fMotor or past lMotor, and the selection starts at the same value
    ''' as fMotor.
    ''' </summary>
    Private fMotor As CmcMotors = 0
    Private lMotor As CmcMotors = CmcMotors.M12
    Private mSelMotor As CmcMotors = 0
    Private _combMainAxisNeeded As Boolean = False
    Private pVisibleAxisTypes As CmcAxisType = 0

#Region "eigene Properties"
    Private pTalkCmc As Cmc
    Private pTalkDG As DataGathering

    ''' <summary>
    ''' Looked up once from the running services and cached; while no Cmc service runs, the lookup
    ''' repeats on each access and returns Nothing.
    ''' </summary>
    Private ReadOnly Property TalkCmc As Cmc
        Get
            If pTalkCmc Is Nothing Then
                pTalkCmc = Service.Service_GetRunningService(GetType(Cmc))
            End If
            Return pTalkCmc
        End Get
    End Property
    Private ReadOnly Property TalkDG As DataGathering
        Get
            If pTalkDG Is Nothing Then
                pTalkDG = Service.Service_GetRunningService(GetType(DataGathering))
            End If
            Return pTalkDG
        End Get
    End Property
#End Region

    Private Sub AxisSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Without a Cmc service no motor can be shown, so the control is disabled and keeps
            ' its initial selection.
            If TalkCmc Is Nothing Then
                Enabled = False
                Exit Sub
            End If

            ' The initial value may not be a usable motor, so FindNext moves to the first one that
            ' is.
            FindNext()
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub cmdNext_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        GoNext()
    End Sub
    ''' <summary>
    ''' GoBack leaves the selection unchanged once no earlier motor passes CanSelectMotor, so
    ''' repeating it until nothing changes ends on the lowest selectable motor.
    ''' </summary>
    Public Sub GoFirst()
        Dim oOldMotor As CmcMotors
        Do
            oOldMotor = mSelMotor
            GoBack()
        Loop Until mSelMotor = oOldMotor
    End Sub
    Public Sub GoNext()
        Dim nM As CmcMotors = mSelMotor

        ' At the upper bound nothing lies ahead.
        If nM >= lMotor Then Exit Sub

        Do
            nM += 1

            ' Combined mode replaces a group's later members by the next group's entry: a step
            ' landing on V becomes W, and one landing anywhere from Y to R goes straight to U.
            If _combMainAxisNeeded Then
                Select Case nM
                    Case CmcMotors.Y To CmcMotors.R
                        nM = CmcMotors.U
                    Case CmcMotors.V
                        nM = CmcMotors.W
                    Case CmcMotors.A
                        nM = CmcMotors.D
                    Case CmcMotors.E
                        nM = CmcMotors.M11
                    ' M12 stays a stop only while M11 cannot be selected; otherwise M11 already
                    ' stands for the pair and the walk moves on to PITABLE.
                    Case CmcMotors.M12
                        If Not CanSelectMotor(CmcMotors.M11) Then
                            nM = CmcMotors.M12
                        Else
                            nM = CmcMotors.PITABLE
                        End If
                End Select
            End If

            If CanSelectMotor(nM) Then Exit Do
        Loop While nM < lMotor
        ' If the loop runs out at lMotor without a match, the setter rejects the unselectable
        ' value and the selection stays put.
        SelectedAxis = nM
    End Sub

    Private Sub cmdBack_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
        GoBack()
    End Sub
    Public Sub GoBack()
        Dim nM As CmcMotors = mSelMotor

        If nM <= fMotor Then Exit Sub
        Do
            nM -= 1

            If _combMainAxisNeeded Then
                ' Going back, a landing inside a group moves to that group's first member, e.g. V
                ' becomes U and anything from Y to R becomes X.
                Select Case nM
                    Case CmcMotors.Y To CmcMotors.R
                        nM = CmcMotors.X
                    Case CmcMotors.V
                        nM = CmcMotors.U
                    Case CmcMotors.A
                        nM = CmcMotors.W
                    Case CmcMotors.E
                        nM = CmcMotors.D
                    Case CmcMotors.M12
                        nM = CmcMotors.M11
                End Select
            End If

            If CanSelectMotor(nM) Then Exit Do
        Loop While nM > fMotor
        SelectedAxis = nM
    End Sub
    Private Sub FindNext()
        Dim nM As CmcMotors = mSelMotor
        Dim wrapped As Boolean = False

        ' A selectable current motor is kept, so this only moves when the filter or the motor list
        ' rules out the present one.
        If Not CanSelectMotor(nM) Then
            Do
                If nM >= lMotor Then
                    ' A second wrap means every motor was tried, also when the search skips the
                    ' current one (M2 in combined mode); the setter then ignores the invalid nM.
                    If wrapped Then Exit Do
                    wrapped = True
                    ' Restart from the lower bound; that motor is checked at the bottom of the
                    ' same pass.
                    nM = fMotor
                Else
                    nM += 1
                    If _combMainAxisNeeded Then
                        Select Case nM
                            Case CmcMotors.Y To CmcMotors.R
                                nM = CmcMotors.U
                            Case CmcMotors.V
                                nM = CmcMotors.W
                            Case CmcMotors.A
                                nM = CmcMotors.D
                            Case CmcMotors.E
                                nM = CmcMotors.M11
                            Case CmcMotors.M12
                                ' Unlike GoNext, M12 always maps to PITABLE here, without looking
                                ' at M11.
                                nM = CmcMotors.PITABLE
                        End Select
                    End If
                End If
                If CanSelectMotor(nM) Then Exit Do
            Loop Until nM = mSelMotor
        End If

        SelectedAxis = nM
    End Sub
    Private Sub ChangeAxis(ByVal n As CmcMotors)
        ' Listeners hear MotorSelecting while mSelMotor still holds the old motor; MotorSelected
        ' follows once the label shows the new one.
        RaiseEvent MotorSelecting()
        mSelMotor = n

        If _combMainAxisNeeded Then
            Select Case mSelMotor
                Case CmcMotors.X To CmcMotors.R
                    LabelDescription.Text = "Primary Axes"
                Case CmcMotors.U, CmcMotors.V
                    LabelDescription.Text = "Secondary Axes: U, V"
                Case CmcMotors.W, CmcMotors.A
                    LabelDescription.Text = "Secondary Axes: PHS"
                ' W, A, D and E all get the same label text.
                Case CmcMotors.D, CmcMotors.E
                    LabelDescription.Text = "Secondary Axes: PHS"
                Case CmcMotors.M11, CmcMotors.M12
                    LabelDescription.Text = "Secondary Axes: M11, M12"
                Case Else
                    LabelDescription.Text = "Axis: " & TalkCmc.Motors(mSelMotor).Name
            End Select
        Else
            LabelDescription.Text = "Axis: " & TalkCmc.Motors(mSelMotor).Name
        End If

        ' The motor is passed on as a CmcAxes by its numeric value.
        RaiseEvent MotorSelected(CType(mSelMotor, CmcAxes))
    End Sub

    <Browsable(False)>
    Public Property SelectedAxis As CmcMotors
        Get
            SelectedAxis = mSelMotor
        End Get
        Set(ByVal Value As CmcMotors)
            ' Without the Cmc service, and for any motor CanSelectMotor rejects, the assignment is
            ' ignored and no event fires.
            If TalkCmc Is Nothing Then Exit Property

            If CanSelectMotor(Value) Then
                ChangeAxis(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only a motor present in Motors, not Nothing and IsValid counts, and unless VisibleAxisTypes
    ''' is Unknown, only one with an axis of those types; everything else returns False.
    ''' </summary>
    Private Function CanSelectMotor(ByVal Value As CmcMotors)
        If TalkCmc.Motors IsNot Nothing Then
            If TalkCmc.Motors.ContainsKey(Value) Then
                Dim oMotor As Vallerix.Cmm.Driver.Devices.Motor = TalkCmc.Motors(Value)
                If Not oMotor Is Nothing Then
                    ' The filter compares whole bit sets: an axis whose type carries only some of
                    ' several requested flags does not count.
                    Return oMotor.IsValid AndAlso (pVisibleAxisTypes = CmcAxisType.Unknown OrElse
                        oMotor.Axes.Exists(Function(a) (a.Type And pVisibleAxisTypes) = pVisibleAxisTypes))
                End If
            End If
        End If
        Return False
    End Function


    Public WriteOnly Property Needed() As Boolean
        Set(ByVal Value As Boolean)
            ' Only hides or shows the navigation; the selection and events are unaffected.
            cmdBack.Visible = Value
            cmdNext.Visible = Value
            LabelDescription.Visible = Value
        End Set
    End Property

    Public WriteOnly Property CombMainAxisNeeded() As Boolean
        Set(ByVal value As Boolean)
            _combMainAxisNeeded = value
            ' Re-announces the current motor so the label follows the new mode; the motor is
            ' neither moved to its group's first member nor rechecked.
            ChangeAxis(mSelMotor)
        End Set
    End Property

    Public Property VisibleAxisTypes() As CmcAxisType
        Get
            Return pVisibleAxisTypes
        End Get
        Set(ByVal value As CmcAxisType)
            pVisibleAxisTypes = value
            ' Moves away from the current motor only if it no longer passes the new filter.
            FindNext()
        End Set
    End Property

End Class
