Imports Vallerix.BrileLin.Driver

Public Class Axis
    Inherits CmcHelper

    ''' <summary>
    ''' Collection shared by every axis of one set; the constructor adds this instance to it, and
    ''' the default indexer looks up sibling axes in it.
    ''' </summary>
    Dim _axes As Axes
    ''' <summary>
    ''' Exposes the same collection the constructor registered this axis into, not a copy built for
    ''' the caller.
    ''' </summary>
    ReadOnly Property Collection As Axes
        Get
            Return _axes
        End Get
    End Property
    ''' <summary>
    ''' Axis identifier whose integer value is joined into every variable name below; with the &amp;
    ''' operator the enum turns into its number, so an axis whose value is 3 reads ProportionalGain
    ''' from "I330".
    ''' </summary>
    Dim n As CmcAxes
    ''' <summary>
    ''' Axis type from the constructor or the Type property; it is only stored, and no property in
    ''' this class branches on it.
    ''' </summary>
    Dim t As CmcAxisType = CmcAxisType.Unknown
    ''' <summary>
    ''' Cache for ServoCyclePeriodExtension; -1 means nothing is cached, so the next buffered read
    ''' has to query the controller.
    ''' </summary>
    Dim _servoCyclePeriodExtensionBuffered As Double = -1
    ''' <summary>
    ''' Overload that leaves the type Unknown and delegates to the full constructor, so the axis is
    ''' still registered in axes.
    ''' </summary>
    Sub New(ByRef cmc As Cmc, ByVal axis As CmcAxes, ByVal axes As Axes)
        Me.New(cmc, axis, CmcAxisType.Unknown, axes)
    End Sub
    ''' <summary>
    ''' Runs the CmcHelper constructor first, then stores the fields and last adds itself to axes
    ''' under its axis number, so it shows up in the indexer of every axis that shares that
    ''' collection once construction ends; what a duplicate key does is decided by Axes.Add.
    ''' </summary>
    Sub New(ByRef cmc As Cmc, ByVal axis As CmcAxes, ByVal type As CmcAxisType, ByVal axes As Axes)
        MyBase.New(cmc)
        n = axis
        t = type
        _axes = axes
        _axes.Add(n, Me)
    End Sub
    ''' <summary>
    ''' Default indexer that ignores this axis and returns the sibling registered under key, so
    ''' axis(CmcAxes.Y) works from any axis in the set.
    ''' </summary>
    Default ReadOnly Property Axis(ByVal key As CmcAxes) As Axis
        Get
            Return _axes.Item(key)
        End Get
    End Property
    ''' <summary>
    ''' Returns the enum value itself; Name gives the text form.
    ''' </summary>
    ReadOnly Property Number As CmcAxes
        Get
            Return n
        End Get
    End Property
    ''' <summary>
    ''' Display text built from the numeric axis value, for example a value of 3 gives "Axis 3";
    ''' ToString returns the same text.
    ''' </summary>
    ReadOnly Property Name As String
        Get
            Return "Axis " & CInt(n)
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Name
    End Function
    ''' <summary>
    ''' Changing the type only updates the field; nothing is sent to the controller.
    ''' </summary>
    Property Type() As CmcAxisType
        Get
            Return t
        End Get
        Set(ByVal value As CmcAxisType)
            t = value
        End Set
    End Property

#Region "IXX00, IXX01, m(xx)71"
    ''' <summary>
    ''' VM11 and VM12 read their state from P&amp;n&amp;00, and any value above 0 counts as enabled.
    ''' Other axes need I&amp;n&amp;00 to be exactly 1, so a stored 2 or -1 reads as disabled. The
    ''' setter writes 1 or 0 to I&amp;n&amp;00 and does nothing for VM11 and VM12.
    ''' </summary>
    Property Enabled() As Boolean
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                If SendQuery("P" & n & "00") > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                If SendQuery("I" & n & "00") = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim v As Double
            If value Then
                v = 1
            Else
                v = 0
            End If
            ' v is worked out before this test but is used only on the I-variable path.
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "00", v)
            End If
        End Set
    End Property

    ''' <summary>
    ''' VM11 and VM12 have no commutation variable here, so reading gives 0 and writing is dropped;
    ''' other axes use I&amp;n&amp;01, and the Short is sent as an Integer.
    ''' </summary>
    Property CommutationEnabled() As Short
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "01")
            End If
        End Get
        Set(ByVal value As Short)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "01", CInt(value))
            End If
        End Set
    End Property


#End Region


#Region "Ixx30-Ixx65"
    ''' <summary>
    ''' For VM11 and VM12 the gain is an M variable numbered from the axis value minus 28. The
    ''' setter also copies it to P&amp;n&amp;48, while the getter reads only the M variable. In VB,
    ''' - binds tighter than &amp;, so an axis value of k gives "M" &amp; (k-28) &amp; "28" rather
    ''' than a text subtraction. Other axes use I&amp;n&amp;30.
    ''' </summary>
    Property ProportionalGain() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "28")
            Else
                Return SendQuery("I" & n & "30")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "28", value)
                SendAssignment("P" & n & "48", value)
            Else
                SendAssignment("I" & n & "30", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same VM pattern as ProportionalGain: the M variable with suffix 30 is mirrored into
    ''' P&amp;n&amp;50. Other axes use I&amp;n&amp;31.
    ''' </summary>
    Property DerivativeGain() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "30")
            Else
                Return SendQuery("I" & n & "31")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "30", value)
                SendAssignment("P" & n & "50", value)
            Else
                SendAssignment("I" & n & "31", value)
            End If
        End Set
    End Property

    Property VelocityFF() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("I" & n - 30 & "32")
            Else
                Return SendQuery("I" & n & "32")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("I" & n - 30 & "32", value)
            Else
                SendAssignment("I" & n & "32", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only VM11/VM12 and M11/M12 have this gain; every other axis reads 0 and ignores writes. VM
    ''' axes use M(n-28)32 mirrored to P&amp;n&amp;52. M11 and M12 use M(n+2)32 mirrored to
    ''' P(n+30)52, so an axis value of k writes "M" &amp; (k+2) &amp; "32" and "P" &amp; (k+30)
    ''' &amp; "52".
    ''' </summary>
    Property DesiredVelocityGain() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "32")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "32")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "32", value)
                SendAssignment("P" & n & "52", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "32", value)
                SendAssignment("P" & n + 30 & "52", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' VM axes keep the integral gain in M(n-28)29 with a copy in P&amp;n&amp;49; other axes use
    ''' I&amp;n&amp;33.
    ''' </summary>
    Property IntegralGain() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "29")
            Else
                Return SendQuery("I" & n & "33")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "29", value)
                SendAssignment("P" & n & "49", value)
            Else
                SendAssignment("I" & n & "33", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' From here on, many properties follow one rule: VM11 and VM12 read 0 and drop writes, and
    ''' other axes map straight to I&amp;n&amp; plus a suffix, here 34.
    ''' </summary>
    Property IntegralMode() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "34")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "34", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Acceleration feedforward in I&amp;n&amp;35; VM axes read 0 and ignore writes.
    ''' </summary>
    Property AccelerationFF() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "35")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "35", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept in a P variable numbered 30 above the axis value, with the addition done before joining
    ''' the text: an axis value of k gives "P" &amp; (k+30) &amp; "32".
    ''' </summary>
    Property AccFeedforwardFaktor() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("P" & 30 + n & "32")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("P" & 30 + n & "32", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same P block as AccFeedforwardFaktor with suffix 31, so the two settings for one axis sit
    ''' side by side.
    ''' </summary>
    Property AccFeedforwardJerk() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("P" & 30 + n & "31")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("P" & 30 + n & "31", value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Deadband gain factor in I&amp;n&amp;64; VM axes read 0 and drop writes.
    ''' </summary>
    Property Ixx64DeadbandGainFactor() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "64")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "64", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Deadband size in I&amp;n&amp;65, with the same VM handling as the gain factor above.
    ''' </summary>
    Property Ixx65DeadbandSize() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "65")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "65", value)
            End If
        End Set
    End Property

#End Region

#Region "Ixx11, Ixx12"

    ''' <summary>
    ''' Warning following-error limit in I&amp;n&amp;12; VM axes read 0 and drop writes.
    ''' </summary>
    Property WarningFolErr() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "12")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "12", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Fatal following-error limit in I&amp;n&amp;11, handled the same way as the warning limit.
    ''' </summary>
    Property FatalFE() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "11")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "11", value)
            End If
        End Set
    End Property
#End Region
#Region "Ixx22, Ixx20"

    ''' <summary>
    ''' Jog speed in I&amp;n&amp;22; VM axes read 0 and drop writes.
    ''' </summary>
    Property JogSpeed() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "22")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "22", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Jog acceleration time in I&amp;n&amp;20; VM axes read 0 and drop writes.
    ''' </summary>
    Property JogAccTime() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "20")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "20", value)
            End If
        End Set
    End Property

#End Region

#Region "Ixx28, Ixx29"

    ''' <summary>
    ''' Typed as Integer, unlike its Double neighbours, so the query result is converted on return.
    ''' </summary>
    Property Ixx28InPositionBand() As Integer
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "28")
            End If
        End Get
        Set(ByVal value As Integer)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "28", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' DAC offset in I&amp;n&amp;29; VM axes read 0 and drop writes.
    ''' </summary>
    Property DACOffset() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "29")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "29", value)
            End If
        End Set
    End Property

#End Region

#Region "Encoder related"
    ''' <summary>
    ''' Reports bit 2 (&amp;H4) of the axis encoder control register as 1 or 0. The register depends
    ''' on CPU type and axis: PMAC1 lists only X, Y, Z and R, the Turbo range adds V, M11 and M12,
    ''' and PPmac lists X, Y, Z, R and V. For R, and for V on PPmac, the axis setting P(30+n)15
    ''' switches to another register when it is 2. Any axis or CPU type left without a register name
    ''' throws NotImplementedException.
    ''' </summary>
    Property EncCountDir() As Short
        Get
            Dim str As String = ""
            Dim val% = 0
            Dim ifler%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                ' A Case range matches every CpuType value from TURBO1 through TURBOU, both ends
                ' included.
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            ' The switch is read with TalkCmc.Controller.SendQueryInt. Only the
                            ' value 2 selects P3402; any other value keeps I7040, the same
                            ' register V uses.
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select

                Case PmacTypes.PPmac

                    ' When the P..15 switch is not 2, R and V both resolve to Gate3[0].Chan[3], so
                    ' on PPmac the two axes read the same register.
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            ' V stores its switch in ifler%, not val%; val% is overwritten with
                            ' the register value below, so either variable would give the same
                            ' result.
                            ifler% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If ifler% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select
            End Select
            If str <> "" Then
                val = Convert.ToInt32(SendQuery(str))
                ' Example: a register value of 13 (binary 1101) has bit 2 set and returns 1, and 9
                ' (binary 1001) returns 0.
                If (val And &H4) = &H4 Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                ' Throwing here lets callers tell an unsupported axis from a cleared bit, which
                ' would read as 0.
                Throw New NotImplementedException
            End If
        End Get

        Set(ByVal value As Short)
            ' Read-modify-write in three steps. The first table picks the register to read; it
            ' matches the getter except that R with switch 2 reads M3497 on Turbo and
            ' Gate1[4].Chan[0] on PPmac instead of P3402. Bit 2 is then changed, and a second
            ' table picks the write template.
            Dim str As String = ""
            Dim val% = 0
            Dim bits%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            ' val% keeps this switch value past the first Select, and the template
                            ' Select below tests it again, so R reads and writes the same pair.
                            ' Axes that never query the switch leave val% at 0 and take the Else
                            ' branches.
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "M3497"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select
            End Select
            If str <> "" Then
                ' Setting ORs in 4. Clearing ANDs with 11 (binary 1011), which keeps only bits 0,
                ' 1 and 3. For example, 7 stays 7 when set and becomes 3 when cleared, and 21
                ' (binary 10101) cleared becomes 1 because bit 4 is dropped too.
                bits = Convert.ToInt32(SendQuery(str))
                If value = 1 Then
                    bits = bits Or 4
                Else
                    bits = bits And 11
                End If
                ' Templates use "v" as a placeholder for the new bits. A two-part template such as
                ' "M3497=vP3402=v" sends both assignments in one command, so the register and its
                ' P copy get the same value.
                Select Case _controller.CpuType
                    Case PmacTypes.PMAC1
                        Select Case n
                            Case CmcAxes.X
                                str = "I900=v"
                            Case CmcAxes.Y
                                str = "I905=v"
                            Case CmcAxes.Z
                                str = "I910=v"
                            Case CmcAxes.R
                                str = "I915=v"
                        End Select
                    Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                        Select Case n
                            Case CmcAxes.X
                                str = "I7010=v"
                            Case CmcAxes.Y
                                str = "I7020=v"
                            Case CmcAxes.Z
                                str = "I7030=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "M3497=vP3402=v"
                                Else
                                    str = "I7040=v"
                                End If
                            Case CmcAxes.V
                                str = "I7040=v"
                            Case CmcAxes.M11
                                str = "M1344=vP4102=v"
                            Case CmcAxes.M12
                                str = "M1444=vP4202=v"
                        End Select
                    Case PmacTypes.PPmac
                        Select Case n
                            Case CmcAxes.X
                                str = "Gate3[0].Chan[0].EncCtrl=v"

                            Case CmcAxes.Y
                                str = "Gate3[0].Chan[1].EncCtrl=v"
                            Case CmcAxes.Z
                                str = "Gate3[0].Chan[2].EncCtrl=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3402=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case CmcAxes.V
                                If val% = 2 Then
                                    ' On PPmac, V with switch 2 copies the bits into P3602, while
                                    ' R copies them into P3402.
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3602=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case Else
                        End Select
                End Select
                ' This is reached only if the read and write tables disagree; with the current
                ' tables each axis that has a read register also has a template.
                If str <> "" Then
                    ' Replace swaps every lowercase v, so template names must not contain that
                    ' letter; bits = 7 turns "I7010=v" into "I7010=7".
                    Send(str.Replace("v", bits.ToString))
                Else
                    Throw New NotImplementedException
                End If
            Else
                Throw New NotImplementedException
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the same register tables as EncCountDir but reads bit 1 (&amp;H2); for example, 6
    ''' (binary 0110) returns 1 and 5 (binary 0101) returns 0.
    ''' </summary>
    Property TachoCountDir() As Short
        Get
            Dim str As String = ""
            Dim val% = 0
            Dim ifler%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            ifler% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If ifler% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select
            End Select
            If str <> "" Then
                val = Convert.ToInt32(SendQuery(str))
                If (val And &H2) = &H2 Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                Throw New NotImplementedException
            End If
        End Get
        Set(ByVal value As Short)
            ' Same read-modify-write flow as the EncCountDir setter, with the same register and
            ' template tables, applied to bit 1.
            Dim str As String = ""
            Dim val% = 0
            Dim bits%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "M3497"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select
            End Select
            If str <> "" Then
                bits = Convert.ToInt32(SendQuery(str))
                ' Setting ORs in &H2. Clearing ANDs with 13 (binary 1101), so 15 becomes 13 and
                ' any bits above 3 are dropped as well.
                If value = 1 Then
                    bits = bits Or &H2
                Else
                    bits = bits And 13
                End If
                Select Case _controller.CpuType
                    Case PmacTypes.PMAC1
                        Select Case n
                            Case CmcAxes.X
                                str = "I900=v"
                            Case CmcAxes.Y
                                str = "I905=v"
                            Case CmcAxes.Z
                                str = "I910=v"
                            Case CmcAxes.R
                                str = "I915=v"
                        End Select
                    Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                        Select Case n
                            Case CmcAxes.X
                                str = "I7010=v"
                            Case CmcAxes.Y
                                str = "I7020=v"
                            Case CmcAxes.Z
                                str = "I7030=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "M3497=vP3402=v"
                                Else
                                    str = "I7040=v"
                                End If
                            Case CmcAxes.V
                                str = "I7040=v"
                            Case CmcAxes.M11
                                str = "M1344=vP4102=v"
                            Case CmcAxes.M12
                                str = "M1444=vP4202=v"
                        End Select
                    Case PmacTypes.PPmac
                        Select Case n
                            Case CmcAxes.X
                                str = "Gate3[0].Chan[0].EncCtrl=v"
                            Case CmcAxes.Y
                                str = "Gate3[0].Chan[1].EncCtrl=v"
                            Case CmcAxes.Z
                                str = "Gate3[0].Chan[2].EncCtrl=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3402=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case CmcAxes.V
                                If val% = 2 Then
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3602=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case Else
                        End Select
                End Select
                If str <> "" Then
                    Send(str.Replace("v", bits.ToString))
                Else
                    Throw New NotImplementedException
                End If
            Else
                Throw New NotImplementedException
            End If
        End Set
    End Property
#End Region

#Region "Motor Outputs"
    ''' <summary>
    ''' Same register tables again, here reading bit 0 (&amp;H1), so any odd register value returns
    ''' 1.
    ''' </summary>
    Property MotorOutDir() As Short
        Get
            Dim str As String = ""
            Dim val% = 0
            Dim ifler%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "P3402"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            ifler% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If ifler% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select

            End Select
            If str <> "" Then
                val = Convert.ToInt32(SendQuery(str))
                If (val And &H1) = &H1 Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                Throw New NotImplementedException
            End If
        End Get
        Set(ByVal value As Short)
            ' Same read-modify-write flow as the other direction setters, applied to bit 0.
            Dim str As String = ""
            Dim val% = 0
            Dim bits%
            Select Case _controller.CpuType
                Case PmacTypes.PMAC1
                    Select Case n
                        Case CmcAxes.X
                            str = "I900"
                        Case CmcAxes.Y
                            str = "I905"
                        Case CmcAxes.Z
                            str = "I910"
                        Case CmcAxes.R
                            str = "I915"
                    End Select
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.X
                            str = "I7010"
                        Case CmcAxes.Y
                            str = "I7020"
                        Case CmcAxes.Z
                            str = "I7030"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "M3497"
                            Else
                                str = "I7040"
                            End If
                        Case CmcAxes.V
                            str = "I7040"
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select

                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.X
                            str = "Gate3[0].Chan[0].EncCtrl"
                        Case CmcAxes.Y
                            str = "Gate3[0].Chan[1].EncCtrl"
                        Case CmcAxes.Z
                            str = "Gate3[0].Chan[2].EncCtrl"
                        Case CmcAxes.R
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case CmcAxes.V
                            val% = TalkCmc.Controller.SendQueryInt("P" & 30 + n & "15")
                            If val% = 2 Then
                                str = "Gate1[4].Chan[0].EncCtrl"
                            Else
                                str = "Gate3[0].Chan[3].EncCtrl"
                            End If
                        Case Else
                    End Select
            End Select
            If str <> "" Then
                bits = Convert.ToInt32(SendQuery(str))
                If value = 1 Then
                    ' Setting ORs in 1. Clearing ANDs with 14 (binary 1110), so 7 becomes 6 and
                    ' bits above 3 are lost.
                    bits = bits Or &H1
                Else
                    bits = bits And 14
                End If
                Select Case _controller.CpuType
                    Case PmacTypes.PMAC1
                        Select Case n
                            Case CmcAxes.X
                                str = "I900=v"
                            Case CmcAxes.Y
                                str = "I905=v"
                            Case CmcAxes.Z
                                str = "I910=v"
                            Case CmcAxes.R
                                str = "I915=v"
                        End Select
                    Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                        Select Case n
                            Case CmcAxes.X
                                str = "I7010=v"
                            Case CmcAxes.Y
                                str = "I7020=v"
                            Case CmcAxes.Z
                                str = "I7030=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "M3497=vP3402=v"
                                Else
                                    str = "I7040=v"
                                End If
                            Case CmcAxes.V
                                str = "I7040=v"
                            Case CmcAxes.M11
                                str = "M1344=vP4102=v"
                            Case CmcAxes.M12
                                str = "M1444=vP4202=v"
                        End Select
                    Case PmacTypes.PPmac
                        Select Case n
                            Case CmcAxes.X
                                str = "Gate3[0].Chan[0].EncCtrl=v"
                            Case CmcAxes.Y
                                str = "Gate3[0].Chan[1].EncCtrl=v"
                            Case CmcAxes.Z
                                str = "Gate3[0].Chan[2].EncCtrl=v"
                            Case CmcAxes.R
                                If val% = 2 Then
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3402=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case CmcAxes.V
                                If val% = 2 Then
                                    str = "Gate1[4].Chan[0].EncCtrl=vP3602=v"
                                Else
                                    str = "Gate3[0].Chan[3].EncCtrl=v"
                                End If
                            Case Else
                        End Select
                End Select
                If str <> "" Then
                    Send(str.Replace("v", bits.ToString))
                Else
                    Throw New NotImplementedException
                End If
            Else
                Throw New NotImplementedException
            End If
        End Set
    End Property

#End Region


#Region "Feedbak Module"
    ''' <summary>
    ''' Bit 3 (&amp;H8) of M1344 or M1444, defined only for M11 and M12 on the Turbo range. The
    ''' PPmac branches name no register, so PPmac, every other axis and every other CPU type throw
    ''' NotImplementedException.
    ''' </summary>
    Property FeedbackType() As Short
        Get
            Dim str As String = ""
            Dim val% = 0
            Select Case _controller.CpuType
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.M11
                        Case CmcAxes.M12
                    End Select
            End Select
            If str <> "" Then
                val = Convert.ToInt32(SendQuery(str))
                If (val And &H8) = &H8 Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                Throw New NotImplementedException
            End If
        End Get
        Set(ByVal value As Short)
            Dim str As String = ""
            Dim val% = 0
            Select Case _controller.CpuType
                Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                    Select Case n
                        Case CmcAxes.M11
                            str = "M1344"
                        Case CmcAxes.M12
                            str = "M1444"
                    End Select
                Case PmacTypes.PPmac
                    Select Case n
                        Case CmcAxes.M11
                        Case CmcAxes.M12

                    End Select
            End Select
            If str <> "" Then
                ' Here val holds the register bits itself, not a switch value as in the direction
                ' setters.
                val = Convert.ToInt32(SendQuery(str))
                If value = 1 Then
                    val = val Or &H8
                Else
                    ' Setting ORs in 8, so 4 becomes 12. Clearing ANDs with 7, which drops bit 3
                    ' and everything above it, so 12 (binary 1100) becomes 4.
                    val = val And 7
                End If
                Select Case _controller.CpuType
                    Case PmacTypes.TURBO1 To PmacTypes.TURBOU
                        Select Case n
                            Case CmcAxes.M11
                                ' Writes the new value to the M variable and copies it to P4102
                                ' (P4202 for M12) in one command.
                                str = "M1344=vP4102=v"
                            Case CmcAxes.M12
                                str = "M1444=vP4202=v"
                        End Select
                    Case PmacTypes.PPmac
                        Select Case n
                            Case CmcAxes.M11

                            Case CmcAxes.M12

                        End Select
                End Select
                If str <> "" Then
                    Send(str.Replace("v", val.ToString))
                Else
                    Throw New NotImplementedException
                End If
            Else
                Throw New NotImplementedException
            End If
        End Set
    End Property

#End Region


#Region "Servo_Loop"

    ''' <summary>
    ''' Each get queries I&amp;n&amp;60 and, as a side effect, refreshes the cache; VM11 and VM12
    ''' read 0 without touching it. The setter writes the variable and resets the cache to -1
    ''' instead of storing value, so the next buffered read fetches what the controller now holds.
    ''' </summary>
    Property ServoCyclePeriodExtension() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                _servoCyclePeriodExtensionBuffered = SendQuery("I" & n & "60")
                Return _servoCyclePeriodExtensionBuffered
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "60", value)
                _servoCyclePeriodExtensionBuffered = -1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the cached value if there is one; otherwise it does a full read through
    ''' ServoCyclePeriodExtension, which fills the cache. A controller value of exactly -1 looks
    ''' like an empty cache and is queried again on each call. For VM11 and VM12 the cache is never
    ''' filled, so each call falls through to the getter, which returns 0 without a query.
    ''' </summary>
    ReadOnly Property ServoCyclePeriodExtensionBuffered() As Double
        Get
            If _servoCyclePeriodExtensionBuffered = -1 Then
                Return ServoCyclePeriodExtension
            Else
                Return _servoCyclePeriodExtensionBuffered
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counts per commutation cycles in I&amp;n&amp;71; VM axes read 0 and drop writes.
    ''' </summary>
    Property Ixx71CountsPerNCommutationCycles() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "71")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "71", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike its neighbours this property has no VM case, so VM11 and VM12 also read and write
    ''' I&amp;n&amp;72.
    ''' </summary>
    Property Ixx72CommutationPhaseAngle() As Double

        Get
            Return SendQuery("I" & n & "72")

        End Get
        Set(ByVal value As Double)
            SendAssignment("I" & n & "72", value)

        End Set
    End Property

#Region "p. 109 Table 18. Torque/Current Loop Registers"
    ''' <summary>
    ''' For VM11 and VM12 one value goes to four places: M(n-28)21 and M(n-28)25, each with its P
    ''' copy in P&amp;n&amp;41 and P&amp;n&amp;45. The getter reads back only M(n-28)21, so a change
    ''' made to the other three elsewhere does not show here.
    ''' </summary>
    Property Ixx61CurrentLoopIntegralGain() As Double ' p. 109 Table 18. Torque/Current Loop Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "21")
            Else
                Return SendQuery("I" & n & "61")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "21", value)
                SendAssignment("P" & n & "41", value)
                SendAssignment("M" & n - 28 & "25", value)
                SendAssignment("P" & n & "45", value)

            Else
                SendAssignment("I" & n & "61", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same four-way VM write as the integral gain, using M(n-28)20 and M(n-28)24 with
    ''' P&amp;n&amp;40 and P&amp;n&amp;44; the getter reads only M(n-28)20.
    ''' </summary>
    Property Ixx62CurrentLoopForwardPathProportionalGain() As Double  ' p. 109 Table 18. Torque/Current Loop Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "20")
            Else
                Return SendQuery("I" & n & "62")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "20", value)
                SendAssignment("P" & n & "40", value)
                SendAssignment("M" & n - 28 & "24", value)
                SendAssignment("P" & n & "44", value)
            Else
                SendAssignment("I" & n & "62", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The VM setter writes M(n-28)27 and its copy P&amp;n&amp;47. It also writes I(n-30)69, the
    ''' limit name a non-VM axis with value n-30 would use. The getter reads only the M variable.
    ''' </summary>
    Property Ixx69OutputCommandLimit() As Double  ' p. 109 Table 18. Torque/Current Loop Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "27")
            Else
                Return SendQuery("I" & n & "69")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "27", value)
                SendAssignment("P" & n & "47", value)
                SendAssignment("I" & n - 30 & "69", value)
            Else
                SendAssignment("I" & n & "69", value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Back-path proportional gain in I&amp;n&amp;76; VM axes read 0 and drop writes.
    ''' </summary>
    Property Ixx76CurrentLoopBackPathProportionalGain() As Double  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "76")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "76", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Magnetization current in I&amp;n&amp;77; VM axes read 0 and drop writes.
    ''' </summary>
    Property Ixx77MagnetizationCurrent() As Double  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "77")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "77", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maximum program velocity in I&amp;n&amp;16; VM axes read 0 and drop writes.
    ''' </summary>
    Property Ixx16MaximumProgramVelocity() As Double  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "16")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "16", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' On PPmac the controller holds the reciprocal of the value exposed here, so the getter
    ''' returns 1/x and the setter sends 1/value. Reading 0.5 gives 2, and writing 4 sends 0.25.
    ''' Both are Double divisions, so a 0 becomes infinity rather than raising an error.
    ''' </summary>
    Property Ixx17MaximumProgramAcceleration() As Double  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Dim val As Double
                val = SendQuery("I" & n & "17")
                If _controller.CpuType = PmacTypes.PPmac Then
                    val = 1 / val
                End If
                Return val
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                If _controller.CpuType = PmacTypes.PPmac Then
                    value = 1 / value
                End If
                SendAssignment("I" & n & "17", value)
            End If
        End Set
    End Property
  
    ''' <summary>
    ''' Not supported on PPmac, where both accessors throw NotImplementedException. Other CPU types
    ''' use I&amp;n&amp;70 for every axis, VM11 and VM12 included.
    ''' </summary>
    Property Ixx70NumberOfCommutationCycles() As Integer  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            If _controller.CpuType = PmacTypes.PPmac Then
                Throw New NotImplementedException
            End If
            Return SendQuery("I" & n & "70")
        End Get
        Set(ByVal value As Integer)
            If _controller.CpuType = PmacTypes.PPmac Then
                Throw New NotImplementedException
            Else
                SendAssignment("I" & n & "70", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' There is no CPU or VM check, so every axis reads and writes I&amp;n&amp;75.
    ''' </summary>
    Property Ixx75PhasePositionOffset() As Integer  ' p. 110 Table 19. Current Loop Feedback Conversion Registers
        Get
            Return SendQuery("I" & n & "75")
        End Get
        Set(ByVal value As Integer)

            SendAssignment("I" & n & "75", value)
        End Set
    End Property
#End Region
#End Region

#Region "Motor Setup M43 - M65"
    ''' <summary>
    ''' Motor setup flags exist only for VM11/VM12, in M(n-28)43, and for M11/M12, in M(n+2)43.
    ''' Other axes read 0 and ignore writes, and unlike the gains nothing is copied to a P variable.
    ''' </summary>
    Property Configuration() As Double ' M143
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "43")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "43")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "43", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "43", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 59.
    ''' </summary>
    Property CurrentControllerEnable() As Double ' M159
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "59")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "59")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "59", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "59", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 60.
    ''' </summary>
    Property VelocityControllerEnable() As Double ' M160
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "60")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "60")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "60", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "60", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 61.
    ''' </summary>
    Property PositionControllerEnable() As Double ' M161
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "61")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "61")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "61", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "61", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 62.
    ''' </summary>
    Property VelocityControllerBypass() As Double  ' M162
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "62")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "62")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "62", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "62", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 63.
    ''' </summary>
    Property StepperCurrentMode() As Double  ' M163
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "63")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "63")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "63", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "63", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 64.
    ''' </summary>
    Property CurrentControllerBypass() As Double   ' M164
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "64")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "64")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "64", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "64", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same mapping as Configuration with suffix 65.
    ''' </summary>
    Property ManualPWMEnable() As Double   ' M165
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "65")
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                Return SendQuery("M" & n + 2 & "65")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                SendAssignment("M" & n - 28 & "65", value)
            ElseIf n = CmcAxes.M11 Or n = CmcAxes.M12 Then
                SendAssignment("M" & n + 2 & "65", value)
            End If
        End Set
    End Property
#End Region

#Region "Motor-Specific Parameters M20 - M49"
    ''' <summary>
    ''' Only VM11 and VM12 use this, in M(n-28)31 with a copy in P&amp;n&amp;51; other axes read 0
    ''' and drop writes.
    ''' </summary>
    Property OutputGainVelocity() As Double  ' M131
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "31")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "31", value)
                SendAssignment("P" & n & "51", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Combined view of the two current output gains. The getter reports only channel A, while the
    ''' setter writes the same value to A and then B, which makes four assignments in all. Other
    ''' axes read 0.
    ''' </summary>
    Property OutputGainCurrent() As Double  ' M132
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return OutputGainCurrentA
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                OutputGainCurrentA = value
                OutputGainCurrentB = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Channel A gain in M(n-28)22, copied to P&amp;n&amp;42 on write; only VM axes take part.
    ''' </summary>
    Property OutputGainCurrentA() As Double
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "22")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "22", value)
                SendAssignment("P" & n & "42", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Channel B gain in M(n-28)26, copied to P&amp;n&amp;46 on write; only VM axes take part.
    ''' </summary>
    Property OutputGainCurrentB() As Double

        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("M" & n - 28 & "26")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                SendAssignment("M" & n - 28 & "26", value)
                SendAssignment("P" & n & "46", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Velocity error integration in I&amp;n&amp;96; VM axes read 0 and drop writes.
    ''' </summary>
    Property VelocityErrorIntegration() As Double  ' I196
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return 0
            Else
                Return SendQuery("I" & n & "96")
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Exit Property
            Else
                SendAssignment("I" & n & "96", value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the unscaled value kept in P&amp;n&amp;56. The setter first reads a scale
    ''' factor from P&amp;n&amp;05, writes value times that factor to M(n-28)36, then stores the
    ''' unscaled value in P&amp;n&amp;56. For example, value 2 with a factor of 1.5 writes 3 to the
    ''' M variable and 2 to the P variable. The factor is read on each set, so it must be in place
    ''' before this is written.
    ''' </summary>
    Property StepperMoveCurrent() As Double  ' P* 56
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("P" & n & "56")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Dim M105 As Double

                M105 = SendQuery("P" & n & "05")
                SendAssignment("M" & n - 28 & "36", value * M105)
                SendAssignment("P" & n & "56", value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same scaling as StepperMoveCurrent: value times P&amp;n&amp;05 goes to M(n-28)37, and the
    ''' unscaled value is stored in P&amp;n&amp;57, which the getter returns.
    ''' </summary>
    Property StepperHoldCurrent() As Double  ' P* 57
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("P" & n & "57")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then

                Dim M105 As Double
                M105 = SendQuery("P" & n & "05")
                SendAssignment("M" & n - 28 & "37", value * M105)
                SendAssignment("P" & n & "57", value)

            End If
        End Set
    End Property
    ''' <summary>
    ''' Only VM11 and VM12 react. The getter reads P&amp;n&amp;39, a different variable from the two
    ''' the setter assigns.
    ''' </summary>
    Property Source() As Double ' For VM1x
        Get
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                Return SendQuery("P" & n & "39")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If n = CmcAxes.VM11 Or n = CmcAxes.VM12 Then
                ' The value is converted with CShort and shifted into the upper byte, then the
                ' axis value minus 30 is added in the low bits; a source of 3 with an axis offset
                ' of 2 gives 3*256+2 = 770. M949 is assigned only after M945.
                SendAssignment("M945", (CShort(value) << 8) + n - 30)
                SendAssignment("M949", "58")
            End If
        End Set
    End Property
#End Region
End Class
