' Extends the Cmc service with routines that save, reset and initialize the motion controller, and
' with routines that read axis positions. Reset and Initialize hold the communication device's
' SyncLock object while they send reset commands and then poll the link, calling Connect on serial
' ports and IsConnected on other device types. Each of them refreshes the controller context once
' the lock is released. Position reads send one buffered SendQuery of P variables and map fixed
' result indices onto axes. They can pass X, Y and Z through the device's CAA compensation and
' then derive unit strings from the flag values in the same reply.
Imports System.IO
Imports System.Windows.Forms
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services

Partial Public Class Cmc
    Inherits Services.Service

#Region "Overrides"
    ''' <summary>
    ''' Builds a display string made of the phase's numeric value, a space and a readable label. Any
    ''' value without a case gets the label "Unknown". The ByRef parameter is only read, never
    ''' changed.
    ''' </summary>
    Public Function GetPhaseName(ByRef phaseNumber As CmcPhases) As String
        Dim phaseName As String

        Select Case phaseNumber
            Case CmcPhases.NotAvailable
                phaseName = "Not Available"
            Case CmcPhases.Progdeaktiv
                phaseName = "Progdeaktiv"
            Case CmcPhases.InitProg
                phaseName = "InitProg"
            Case CmcPhases.GoStartPos
                phaseName = "GoStartPos"
            Case CmcPhases.GoFirstMove
                phaseName = "GoFirstMove"
            Case CmcPhases.CalcEndPoint
                phaseName = "CalcEndPoint"
            Case CmcPhases.LostKontakt
                phaseName = "Lost Contact"
            Case CmcPhases.Prog_Run
                phaseName = "Prog Run"
            Case CmcPhases.S_MoveZ_40G
                phaseName = "Calib. Z"
            Case CmcPhases.S_MovePX_40G
                phaseName = "Calib. +X"
            Case CmcPhases.S_MovePY_40G
                phaseName = "Calib. +Y"
            Case CmcPhases.S_MoveNX_40G
                phaseName = "Calib. -X"
            Case CmcPhases.S_MoveNY_40G
                phaseName = "Calib. -Y"
            Case CmcPhases.S_Solve_Matrix
                phaseName = "Calib. Matrix"
            Case CmcPhases.S_Matrix
                phaseName = "S Matrix"
            Case CmcPhases.S_Scan
                phaseName = "S Scan"
            Case CmcPhases.Prog_Restart
                phaseName = "Prog Restart"
            Case CmcPhases.CNCScannen
                phaseName = "CNC Scannen"
            Case CmcPhases.GScannen
                phaseName = "G Scannen"
            Case CmcPhases.ProbeChange
                phaseName = "Probe change"
            Case CmcPhases.TakePoint
                phaseName = "Take Point"
            Case Else
                phaseName = "Unknown"
        End Select

        ' CStr on an enum yields its underlying number, so the result has the form "<number> Prog
        ' Run" rather than the member name.
        Return CStr(phaseNumber) & " " & phaseName
    End Function
#End Region

#Region "CMC Methods"

    ''' <summary>
    ''' Returns True whatever the controller replies, so callers cannot use the result to tell
    ''' whether the save succeeded.
    ''' </summary>
    Public Function Save() As Boolean
        'sends save
        Controller.Send("SAVE", 10000)
        ' On a Power PMAC whose servo clock is stopped, a "$$$" reset follows the save, with the
        ' same 3000 ms timeout and extra arguments that Reset uses.
        If Controller.CpuType = PmacTypes.PPMAC AndAlso (Me.ServoClockRunning = False) Then
            Controller.Send("$$$", 3000, 0, -1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Picks one of three sequences by CpuType: PPMAC, PMACUL and above, or older CPUs. Each
    ''' sequence sends "$$$***" and waits for the link to return before doing anything further.
    ''' Status stays False if the link never came back, and the post-reset steps are then skipped.
    ''' </summary>
    Public Function Reset() As Boolean
        'sends $$$***, waits for up to 20s for connection to come alive
        'if connected then: 
        '   save
        '   perfom initialize
        '   send update context
        Dim status As Boolean

        ' Monitor locks are reentrant on the same thread, so the nested Save and Initialize calls
        ' can take this lock again without blocking.
        SyncLock (Me.Controller.Communication.Device.SyncLockObject)
            If (Me.Controller.CpuType = PmacTypes.PPMAC) Then
                Controller.Send("$$$***", 3000, 0, -1)
                Dim stopper As New Stopwatch
                stopper.Start()
                ' Sleep(1) plus DoEvents keeps the calling UI thread pumping messages while
                ' polling. If the link never answers, the loop ends once just over 20000 ms have
                ' passed, with status False.
                Do
                    System.Threading.Thread.Sleep(1)
                    Application.DoEvents()
                    If (Me.Controller.Communication.Device.Type = BrileLin.Driver.Communication.DeviceTypes.SerialPort) Then
                        status = Me.Connect
                    Else
                        status = Me.IsConnected
                    End If
                Loop Until (stopper.ElapsedMilliseconds > 20000 Or status = True)
                stopper.Stop()
                ' A second "$$$***" and a second 20 s wait happen only when the servo clock still
                ' is not running after the first reset.
                If (Me.ServoClockRunning = False) Then
                    Controller.Send("$$$***", 3000, 0, -1)
                    stopper = New Stopwatch
                    stopper.Start()
                    Do
                        System.Threading.Thread.Sleep(1)
                        Application.DoEvents()
                        If (Me.Controller.Communication.Device.Type = BrileLin.Driver.Communication.DeviceTypes.SerialPort) Then
                            status = Me.Connect
                        Else
                            status = Me.IsConnected
                        End If
                    Loop Until (stopper.ElapsedMilliseconds > 20000 Or status = True)
                    stopper.Stop()
                End If
                ' The order is Save and then Initialize, so Initialize's "$$$" restarts the
                ' controller from the values that were just saved.
                If status = True Then
                    Me.Save()
                    Me.Initialize()
                End If


            ElseIf Me.Controller.CpuType >= PmacTypes.PMACUL Then
                ' The same 20 s reconnect wait is used here. On success, an initialization file is
                ' downloaded before the save and the initialize.
                Me.Controller.Send("$$$***", 3000, 0, -1)
                Dim stopper As New Stopwatch
                stopper.Start()
                Do
                    System.Threading.Thread.Sleep(1)
                    Application.DoEvents()
                    If (Me.Controller.Communication.Device.Type = BrileLin.Driver.Communication.DeviceTypes.SerialPort) Then
                        status = Me.Connect
                    Else
                        status = Me.IsConnected
                    End If
                Loop Until (stopper.ElapsedMilliseconds > 20000 Or status = True)
                stopper.Stop()
                If status = True Then
                    Dim r As String
                    Dim firmwarePmac_21p As System.IO.MemoryStream
                    r = Me.Controller.CpuModel
                    ' The file is chosen by the CpuModel string. Any model other than the two
                    ' listed falls back to the DSP56311 resource.
                    Select Case r
                        Case "DSP56311"
                            firmwarePmac_21p = New System.IO.MemoryStream(My.Resources._31u_initPMAC_311)
                        Case "DSP56321"
                            firmwarePmac_21p = New System.IO.MemoryStream(My.Resources._31u_initPMAC_321)
                        Case Else
                            firmwarePmac_21p = New System.IO.MemoryStream(My.Resources._31u_initPMAC_311)
                    End Select
                    ' The stream wraps an embedded byte array, so closing it right after the
                    ' download releases nothing but the wrapper.
                    Me.DownloadFile(firmwarePmac_21p)
                    firmwarePmac_21p.Close()
                    Me.Save()
                    Me.Initialize()
                End If
            Else
                Me.Controller.Send("$$$***", 3000, 0, -1)
                Dim stopper As New Stopwatch
                stopper.Start()
                Do
                    System.Threading.Thread.Sleep(1)
                    Application.DoEvents()
                    If (Me.Controller.Communication.Device.Type = BrileLin.Driver.Communication.DeviceTypes.SerialPort) Then
                        status = Me.Connect
                    Else
                        status = Me.IsConnected
                    End If
                Loop Until (stopper.ElapsedMilliseconds > 20000 Or status = True)
                stopper.Stop()
                If (status = True) Then
                    ' Older CPUs get no file download. This sequence resets M-variable
                    ' definitions, clears M, P and Q variables 1 through 1023, and then saves,
                    ' without calling Initialize.
                    Controller.Send("M1..1023->*")
                    Controller.Send("M1..1023=0")
                    Controller.Send("P1..1023=0")
                    Controller.Send("Q1..1023=0")
                    status = True
                    Me.Save()
                End If
            End If
        End SyncLock


        ' Runs after the lock is released and whatever the reset outcome was, so the cached
        ' context always reflects the latest attempt.
        Me.RefreshControllerContext(True)
        Return status
    End Function

    Public Function Initialize() As Boolean
        'sends $$$, waits for up to 40s for connection to come alive
        'if connected then: 
        '   send update context
        Dim connected As Boolean
        SyncLock (Me.Controller.Communication.Device.SyncLockObject)
            ' Any exception from sending "$$$" is swallowed, so the 40 s polling loop still runs
            ' and decides the result.
            Try
                Me.Controller.Send("$$$", 40000, -1, 0)
            Catch : End Try
            Dim stopper As New Stopwatch
            stopper.Start()
            Do
                System.Threading.Thread.Sleep(1)
                Application.DoEvents()
                'if type is serialport then connect else checkconnectivity
                If (Me.Controller.Communication.Device.Type = BrileLin.Driver.Communication.DeviceTypes.SerialPort) Then
                    connected = Me.Connect
                Else
                    connected = Me.IsConnected
                End If

            Loop Until (stopper.ElapsedMilliseconds > 40000 Or connected = True)
            stopper.Stop()
        End SyncLock
        Me.RefreshControllerContext(True)
        Return connected
    End Function
#End Region

#Region "GetPositions"
    ''' <summary>
    ''' Only consulted by GetPositionUnits when P360 equals 1, where it chooses between "rev" and
    ''' "deg" for the rotary axis.
    ''' </summary>
    Public Overloads Property RotaryAxisUnitDefinition() As RotaryAxisUnit
        Get
            Return _rotaryAxisUnitDefinition
        End Get
        Set(value As RotaryAxisUnit)
            _rotaryAxisUnitDefinition = value
        End Set
    End Property

    ''' <summary>
    ''' Maps application type and controller flags to unit labels. The LinesAndCircles and Circles
    ''' branches set only x, y, z, r and z2 units, and leave du, eu, m11u and m12u as the caller
    ''' passed them.
    ''' </summary>
    Private Overloads Sub GetPositionUnits(ByVal p360 As Integer, ByVal p388 As Integer, ByVal p1009 As Integer, ByRef xu As String, ByRef yu As String, ByRef zu As String, ByRef ru As String, ByRef du As String, ByRef eu As String, ByVal p4100 As Integer, ByVal p4200 As Integer, ByRef m11u As String, ByRef m12u As String, ByRef z2u As String)
        If (Me.SoftwareApp = AppTypes.LinesAndCircles) Then
            '   x, y and r are degrees
            xu = "deg"
            yu = "deg"
            zu = "mm"
            ru = "deg"
            z2u = "mm"
        ElseIf (Me.SoftwareApp = AppTypes.Circles) Then
            ' User type 6 in the Circles application reports no units for Y and Z2.
            If (Me.UserType = 6) Then
                xu = "mm"
                yu = ""
                zu = "mm"
                ru = "rev"
                z2u = ""
            Else
                xu = "mm"
                yu = "mm"
                zu = "mm"
                ru = "rev"
                z2u = "mm"
            End If
        Else
            xu = "mm"
            yu = "mm"
            zu = "mm"
            z2u = ""
            ' The rotary unit is decided by the first test that matches. P360 = 1 defers to
            ' RotaryAxisUnitDefinition, P360 from 2 to 99 gives "mm", and otherwise P388 of 1, 2
            ' or 3 gives "mm". For example, P360 = 0 with P388 = 2 gives "mm", and P360 = 150 with
            ' P388 = 0 gives "".
            If (p360 = 1) Then
                'angular axis in degree format: P360 = 1
                'could be revolutions, degrees or degrees mod 360
                Select Case (Me.RotaryAxisUnitDefinition)
                    ' A definition value outside these four cases leaves ru unchanged.
                    Case RotaryAxisUnit.Undefined
                        ru = "rev"
                    Case RotaryAxisUnit.Revolutions
                        ru = "rev"
                    Case RotaryAxisUnit.Degrees
                        ru = "deg"
                    Case RotaryAxisUnit.DegreesModulo360
                        ru = "deg"
                End Select
            ElseIf (p360 > 1 And p360 < 100) Then
                'angular axis in distance format: P360 = 2
                ru = "mm"
            ElseIf (p388 = 2 Or p388 = 3 Or p388 = 1) Then
                'angular axis in TP format: P388 = 2 (CC-10 config) or P388 = 3 (CC-2 config)
                ru = "mm"
            Else
                ru = ""
            End If

            ' P1009 = 1 marks the D and E axes as present, which matches the condition
            ' GetPositionWithUnits uses when it fills d and e.
            If (p1009 = 1) Then
                du = "deg"
                eu = "deg"
            Else
                du = ""
                eu = ""
            End If

            ' A positive P4100 or P4200 labels the matching extra motor in revolutions. Zero or a
            ' negative value gives an empty label.
            If p4100 > 0 Then
                m11u = "rev"
            Else
                m11u = ""
            End If

            If p4200 > 0 Then
                m12u = "rev"
            Else
                m12u = ""
            End If

        End If
    End Sub

    Public Overloads Sub GetPosition(Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, Optional ByRef r As Double = 0, Optional ByRef d As Double = 0, Optional ByRef e As Double = 0, Optional ByRef m11 As Double = 0, Optional ByRef m12 As Double = 0, Optional ByRef z2 As Double = 0)
        ' Always requests GEC compensation and discards every unit string. The blank arguments
        ' fall back to the defaults of the optional parameters.
        GetPositionWithUnits(x, y, z, r, d, e, , , , , , , m11, , m12, , z2, , True)
    End Sub

    'returns the raw components of position
    '   Versapmac
    '       rr,zr,xr,rr
    '           constitute the (angular, vertical, horizontal) axis components
    '       xc,yc,zc,rc
    '           these are the same numbers as the uncomp ones
    '   Powerpmac
    '       xr,yr,zr,rr
    '           constitute the rotated coordinates (ie motor set 4)
    '       xc,yc,zc,rc
    '           constitute the compensated axis components (motor set 5)
    Public Overloads Sub GetPositionCompRaw(Optional ByRef xr As Double = 0, Optional ByRef yr As Double = 0, Optional ByRef zr As Double = 0, Optional ByRef rr As Double = 0, Optional ByRef xc As Double = 0, Optional ByRef yc As Double = 0, Optional ByRef zc As Double = 0, Optional ByRef rc As Double = 0)
        'sends a buffered query
        Dim results() As Double
        Dim comp_set() As Double
        Dim raw_set() As Double
        ' Only PMACUL-class CPUs query P1190 to P1193. Older CPUs get a four-element array, which
        ' the branch below never indexes past.
        If Me.Controller.CpuType >= PmacTypes.PMACUL Then
            results = Me.Controller.SendQuery("P175", "P176", "P177", "P178", "P1190", "P1191", "P1192", "P1193")
        Else
            results = Me.Controller.SendQuery("P175", "P176", "P177", "P178")
        End If

        ' The compensated-axis split needs all three conditions. In every other case both output
        ' sets receive the same four values, P175 to P178.
        If Me.SoftwareVersion >= 31.4503 And Me.Options.CAA.Enabled = True And Me.Controller.CpuType >= PmacTypes.PMACUL Then

            'for CC-3
            'return values for both compensated raw axis ( xr, yr, zr, rr )
            'and compensated, rotated system ( xc, yc, zc, rc )

            'assign compensated axes
            xr = Val(results(4))
            yr = Val(results(5))
            zr = Val(results(6))
            rr = Val(results(7))

            'assign compensated components
            xc = Val(results(0))
            yc = Val(results(1))
            zc = Val(results(2))
            rc = Val(results(3))

        Else

            'for CC-10 or OTL's
            'return values for comp axis ( xr, yr, zr, rr )
            'for CC-3 or OTL's
            'return values for comp components ( xc, yc, zc, rc )

            'assign compensated axes
            xr = Val(results(0))
            yr = Val(results(1))
            zr = Val(results(2))
            rr = Val(results(3))

            'assign compensated components
            xc = Val(results(0))
            yc = Val(results(1))
            zc = Val(results(2))
            rc = Val(results(3))

        End If

        ' In full active CAA mode, X, Y and Z of the component set are passed through device
        ' compensation. A nonzero return code leaves the uncompensated values in place. The rotary
        ' component is never compensated.
        If Me.Options.CAA.Mode = CAAModes.ACTIVE_FULL Then

            ' A zeroed 10-element tool offset array is passed, so compensation here is computed
            ' without any tool offset.
            Dim tlo(9) As Double

            'convert the axes to components before compensation
            comp_set = New Double(3) {} 'destination
            raw_set = New Double(3) {} 'source
            raw_set(0) = xc
            raw_set(1) = yc
            raw_set(2) = zc

            If (Me.Controller.Communication.Device.CAACompensate(raw_set, comp_set, tlo) = 0) Then

                'apply compensation
                'assign back to components
                xc = comp_set(0)
                yc = comp_set(1)
                zc = comp_set(2)

            End If
        End If

    End Sub

    'includes option to apply GEC or not
    Public Overloads Sub GetPositionWithUnits(Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, Optional ByRef r As Double = 0, Optional ByRef d As Double = 0, Optional ByRef e As Double = 0, Optional ByRef xu As String = "", Optional ByRef yu As String = "", Optional ByRef zu As String = "", Optional ByRef ru As String = "", Optional ByRef du As String = "", Optional ByRef eu As String = "", Optional ByRef m11 As Double = 0, Optional ByRef m11u As String = "", Optional ByRef m12 As Double = 0, Optional ByRef m12u As String = "", Optional ByRef z2 As Double = 0, Optional ByRef z2u As String = "", Optional ByVal useGEC As Boolean = True)
        'sends a buffered query
        Dim results() As Double
        Dim comp_set() As Double
        Dim raw_set() As Double
        Dim p360, p1009, p388, p4100, p4200 As Integer
        ' All three PMACUL queries return P360, P1009 and the other flags at indices 4 to 13, so
        ' the index reads below hold for each of them. Only the Circles query adds P179 as a
        ' fifteenth value.
        If Me.Controller.CpuType >= PmacTypes.PMACUL Then
            If (Me.SoftwareApp = AppTypes.Circles) Then
                'for rotary axis... the linear scale command is removed
                results = Me.Controller.SendQuery("P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "P1661", "P1641", "P4100", "P4200", "P388", "P179")
            ElseIf useGEC = False And Me.SoftwareVersion >= 31.4503 And Me.Options.CAA.Enabled = True Then
                'for CC-3
                'need to return the comp axes when applying GEC
                results = Me.Controller.SendQuery("P1190", "P1191", "P1192", "P1193", "P360", "P1009", "P378", "P987", "P988", "P1661", "P1641", "P4100", "P4200", "P388")
            Else
                'for CC-10 or OTL
                'return the comp axes when applying GEC
                results = Me.Controller.SendQuery("P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "P1661", "P1641", "P4100", "P4200", "P388")
            End If
        Else
            results = Me.Controller.SendQuery("P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988")
        End If

        ' Pads the reply to 15 entries with zeros. Replies that lack index 14 then give z2 = 0,
        ' and the nine-value reply from older CPUs gives zero for P4100, P4200 and P388.
        ReDim Preserve results(14)

        'x, y, z, r components
        'is always the section of the result
        x = Val(results(0))
        y = Val(results(1))
        z = Val(results(2))
        r = Val(results(3))
        ' Index 14 holds P179 only in the Circles query; in every other case it is the zero
        ' padding.
        z2 = Val(results(14))

        'if using gec
        '   return the compensated axes
        'if not use gec
        '   return the compensated components (for CC-10 and OTL) or the gec axis (CC-3)
        If useGEC = True And Me.Options.CAA.Mode = CAAModes.ACTIVE_FULL Then

            ' Compensation is applied only when useGEC is True. When useGEC is False, the CC-3
            ' query has already returned P1190 to P1193 in the first four slots instead.
            Dim tlo(9) As Double

            'convert the axes to components before compensation
            comp_set = New Double(3) {} 'destination
            raw_set = New Double(3) {} 'source
            raw_set(0) = x
            raw_set(1) = y
            raw_set(2) = z

            If (Me.Controller.Communication.Device.CAACompensate(raw_set, comp_set, tlo) = 0) Then

                'apply compensation
                'assign back to components
                x = comp_set(0)
                y = comp_set(1)
                z = comp_set(2)

            End If
        End If

        ' CInt rounds the Double flags to integers, so a reply of 1.0 becomes 1 and matches the
        ' equality tests below.
        p360 = CInt(results(4))
        p1009 = CInt(results(5))
        p4100 = CInt(results(11))
        p4200 = CInt(results(12))
        p388 = CInt(results(13))


        'converts each revolution coordinate to degrees for each rotary axis
        If p360 = 1 Then Me.ConvertFromRevs(r)

        ' D and E come from P987 and P988. When P1009 is not 1 they keep whatever the caller
        ' passed.
        If (p1009 = 1) Then
            d = Val(results(7))
            e = Val(results(8))
        End If

        ' M11 and M12 are read from P1661 and P1641. Like D and E, they stay untouched when their
        ' flag is zero or negative.
        If p4100 > 0 Then
            m11 = results(9)
        End If

        If p4200 > 0 Then
            m12 = results(10)
        End If

        ' Unit labels are derived from the same flag values, so the units always describe the
        ' positions just returned.
        GetPositionUnits(p360, p388, p1009, xu, yu, zu, ru, du, eu, p4100, p4200, m11u, m12u, z2u)

    End Sub
#End Region

End Class
