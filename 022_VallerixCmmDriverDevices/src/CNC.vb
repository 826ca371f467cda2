''' <summary>
''' Set of properties and methods for CMM model Cmc
''' </summary>
''' <remarks></remarks>
Public Class CNC
    Inherits CmcHelper

#Region " Constructor "

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

#End Region

    ''' <summary>
    ''' Reports the effective limit: the Q1000 value when it is nonzero, otherwise the P100 value,
    ''' which MeasuringAccelerationDesired also reads and writes.
    ''' </summary>
    Public Property MeasuringAccelerationMaximum() As Double
        Get
            ' Both variables are fetched in one query, and the result keeps the order of vars, so
            ' index 0 is P100 and index 1 is Q1000.
            Dim vars() As String = {"P100", "Q1000"}
            Dim result() As Double = Me.SendQuery(vars)

            ' A zero in Q1000 counts as unset. Example: P100 = 500 and Q1000 = 0 returns 500,
            ' while Q1000 = 800 returns 800 whatever P100 holds.
            If result(1) <> 0 Then
                Return result(1)
            Else
                Return result(0) 'BrileLin version < 30.28
            End If
        End Get
        Set(ByVal value As Double)
            ' Only Q1000 is written, so assigning 0 makes the getter fall back to P100 on the next
            ' read.
            Me.SendAssignment("Q1000", value)
        End Set
    End Property

    ''' <summary>
    ''' Same fallback rule as the measuring acceleration limit, with P101 read as the fallback and
    ''' only Q1001 written.
    ''' </summary>
    Public Property MeasuringVelocityMaximum() As Double
        Get
            Dim vars() As String = {"P101", "Q1001"}
            Dim result() As Double = Me.SendQuery(vars)

            If result(1) <> 0 Then
                Return result(1)
            Else
                Return result(0) 'BrileLin version < 30.28
            End If
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("Q1001", value)
        End Set
    End Property

    ''' <summary>
    ''' Same fallback rule with the pair P102 and Q1002.
    ''' </summary>
    Public Property PositioningAccelerationMaximum() As Double
        Get
            Dim vars() As String = {"P102", "Q1002"}
            Dim result() As Double = Me.SendQuery(vars)

            If result(1) <> 0 Then
                Return result(1)
            Else
                Return result(0) 'BrileLin version < 30.28
            End If
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("Q1002", value)
        End Set
    End Property

    ''' <summary>
    ''' Same fallback rule with P103 and Q1003; only Q1003 is written.
    ''' </summary>
    Public Property PositioningVelocityMaximum() As Double
        Get
            Dim vars() As String = {"P103", "Q1003"}
            Dim result() As Double = Me.SendQuery(vars)

            If result(1) <> 0 Then
                Return result(1)
            Else
                Return result(0) 'BrileLin version < 30.28
            End If
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("Q1003", value)
        End Set
    End Property

    ''' <summary>
    ''' P100 is also the fallback of MeasuringAccelerationMaximum, so setting this changes what that
    ''' getter returns while Q1000 is zero.
    ''' </summary>
    Public Property MeasuringAccelerationDesired() As Double
        Get
            Return Me.SendQuery("P100")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P100", value)
        End Set
    End Property

    Public Property MeasuringVelocityDesired() As Double
        Get
            Return Me.SendQuery("P101")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P101", value)
        End Set
    End Property

    Public Property PositioningAccelerationDesired() As Double
        Get
            Return Me.SendQuery("P102")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P102", value)
        End Set
    End Property

    Public Property PositioningVelocityDesired() As Double
        Get
            Return Me.SendQuery("P103")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P103", value)
        End Set
    End Property

    ''' <summary>
    ''' From here on each property maps to one controller variable; every get and every set is its
    ''' own round trip to the controller, with no range or sign check on the value.
    ''' </summary>
    Public Property FastSlowFact() As Double
        Get
            Return Me.SendQuery("P104")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P104", value)
        End Set
    End Property

    Public Property EmergencyStopDistance() As Double
        Get
            Return Me.SendQuery("P211")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P211", value)
        End Set
    End Property

    Public Property UserStopDistanzX() As Double
        Get
            Return Me.SendQuery("P108")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P108", value)
        End Set
    End Property

    ''' <summary>
    ''' Because the attribute passes True, any reference to this property is a compile error, so its
    ''' accessors for P109 cannot be reached from code; MinTA and TaExt below behave the same.
    ''' </summary>
    <[Obsolete]("This parameter is not supported for FW v30.xx or greater", True)> _
    Public Property MinDistBlendingMov() As Double
        Get
            Return Me.SendQuery("P109")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P109", value)
        End Set
    End Property

    <[Obsolete]("This parameter is not supported for FW v30.xx or greater", True)> _
    Public Property MinTA() As Double
        Get
            Return Me.SendQuery("P137")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P137", value)
        End Set
    End Property

    <[Obsolete]("This parameter is not supported for FW v30.xx or greater", True)> _
    Public Property TaExt() As Double
        Get
            Return Me.SendQuery("P138")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P138", value)
        End Set
    End Property

    Public Property ShortMoves() As Double
        Get
            Return Me.SendQuery("P139")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P139", value)
        End Set
    End Property

    Public Property PosWindow() As Double
        Get
            Return Me.SendQuery("P209")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P209", value)
        End Set
    End Property

    Public Property RetractionAccelerationDesired() As Double
        Get
            Return Me.SendQuery("P965")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P965", value)
        End Set
    End Property

    Public Property RetractionVelocityDesired() As Double
        Get
            Return Me.SendQuery("P966")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P966", value)
        End Set
    End Property

    ''' <summary>
    ''' Without True this attribute only raises a compiler warning, so callers can still read and
    ''' write P516; PrehitDistance below behaves the same with P515.
    ''' </summary>
    <[Obsolete]("Not used anymore")> _
    Public Property SearchDistance() As Double
        Get
            Return Me.SendQuery("P516")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P516", value)
        End Set
    End Property

    <[Obsolete]("Not used anymore")> _
    Public Property PrehitDistance() As Double
        Get
            Return Me.SendQuery("P515")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P515", value)
        End Set
    End Property

    Public Property FlyDistance() As Double
        Get
            Return Me.SendQuery("P74")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P74", value)
        End Set
    End Property

    Public Property RetractDistance() As Double
        Get
            Return Me.SendQuery("P264")
        End Get
        Set(ByVal value As Double)
            Me.SendAssignment("P264", value)
        End Set
    End Property

    ''' <summary>
    ''' Only firmware at or above 31.29 has P536; below that the getter reports False without
    ''' querying and the setter sends nothing.
    ''' </summary>
    Public Property NoCNCRetract() As Boolean
        Get
            If Me.TalkCmc.SoftwareVersion >= 31.29 Then
                ' Only an exact 1 reads as True; 0 or any other value, such as 2, reads as False.
                If Me.SendQuery("P536") = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Me.TalkCmc.SoftwareVersion >= 31.29 Then
                If value Then
                    ' The value is passed as the string "1" or "0", not as a number.
                    Me.SendAssignment("P536", "1")
                Else
                    Me.SendAssignment("P536", "0")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same version gate and exact-1 rule as NoCNCRetract, but from 31.08 on and for P1550.
    ''' </summary>
    Public Property GearSearchMoveEnabled() As Boolean
        Get
            If Me.TalkCmc.SoftwareVersion >= 31.08 Then
                If Me.SendQuery("P1550") = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Me.TalkCmc.SoftwareVersion >= 31.08 Then
                If value Then
                    Me.SendAssignment("P1550", "1")
                Else
                    Me.SendAssignment("P1550", "0")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Below firmware 30.25 reads return 0 and writes are dropped silently, so a caller cannot tell
    ''' an unsupported value from a real zero.
    ''' </summary>
    Public Property MeasurementMoveStopDistance() As Double
        Get
            If Me.TalkCmc.SoftwareVersion >= 30.25 Then
                Return Me.SendQuery("P632")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If Me.TalkCmc.SoftwareVersion >= 30.25 Then
                Me.SendAssignment("P632", value)
            End If
        End Set
    End Property

End Class
