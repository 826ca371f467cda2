' Reports and configures the controller's CAA compensation and the related workpiece compensations
' (linear, squareness, HAD, temperature) by reading and writing controller variables through the
' inherited SendQuery, SendQueryInt, SendAssignment and Send calls. Mode builds one CAAModes value
' from the connection type, the basic-compensation flags and the DPRAM CAA status. ModeBuffered
' caches that result in _ModeBuffered, and the cache lasts until Reinit, a Mode read or the
' WPCGECEnabled setter clears it. WPCLinearComp1DTable parses a motor's comp table definition and
' values from text replies, merges them with the limits from the default indexer
' Comp1DTableRanges, and hands everything to CompTable1D.Decipher. Many of the remaining members
' are guarded by CPU type TURBO1 or by the firmware limit and otherwise map one property to one
' controller variable.
Imports Vallerix.Cmm.Server.Interface

Public Class OptCAA
    Inherits CmcHelper

    ''' <summary>
    ''' Firmware threshold shared by ModeOptions, CheckRequirements, WPCHADEnabled and
    ''' WPCTempCompAxesEnabled. A controller reporting 31.44 is treated as lacking basic
    ''' compensation, and one reporting 31.45 or higher as having it.
    ''' </summary>
    Private Const FW_VERSION_LIMIT_STAGE1 As Double = 31.45

    ''' <summary>
    ''' Cached result of Mode. UNDEFINED means nothing is cached, so the next ModeBuffered read
    ''' queries the controller again.
    ''' </summary>
    Private _ModeBuffered As CAAModes = CAAModes.UNDEFINED

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    ''' <summary>
    ''' Check whether any CAA is activated (basic or full).
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean
        Get
            ' Reads Mode, which also clears the ModeBuffered cache. Any CAAModes value ordered
            ' above LOADED_BASIC counts as enabled, so the result depends on the enum's numeric
            ' order.
            Return (Mode > CAAModes.LOADED_BASIC)
        End Get
    End Property

    ''' <summary>
    ''' Check whether any CAA is activated (basic or full)
    ''' </summary>
    Public ReadOnly Property EnabledBuffered() As Boolean
        Get
            ' Uses the same comparison as Enabled but on the cached mode, so the controller is
            ' only queried when the cache is UNDEFINED.
            Return (ModeBuffered > CAAModes.LOADED_BASIC)
        End Get
    End Property

    ''' <summary>
    ''' Get mode from buffered variable or query mode from hardware/codeload.
    ''' </summary>
    Public ReadOnly Property ModeBuffered() As CAAModes
        Get

            ' On a cache miss, Mode is read and stored. Mode calls Reinit first, so this
            ' assignment is what leaves the cache filled. Later reads return the stored value with
            ' no controller traffic until Reinit, a Mode read or the WPCGECEnabled setter resets
            ' it.
            If Me._ModeBuffered = CAAModes.UNDEFINED Then

                'Query control/code
                Me._ModeBuffered = Mode
                Return Me._ModeBuffered

            Else
                Return Me._ModeBuffered

            End If

        End Get
    End Property

    ''' <summary>
    ''' Query current mode from hardware/codeload.
    ''' </summary>
    Public ReadOnly Property Mode() As CAAModes
        Get
            ' Starts at DISABLED. That value is returned when basic compensation is neither active
            ' nor loaded and the DPRAM status is neither 0 nor -300.
            Dim caaMode As CAAModes = CAAModes.DISABLED

            'Reset buffered variables
            Reinit()

            'Check only for ethertcp connection, serial is not yet buffered.
            If Me.TalkCmc.Controller.Communication.CommunicationSetting.Connection.Type = Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Types.Rs232 Then
                ' A serial (RS232) connection returns NOT_ALLOWED before any controller query. The
                ' cache has already been cleared by the Reinit call above, so a Mode read always
                ' invalidates it, even on this early exit.
                Return CAAModes.NOT_ALLOWED
            End If

            'CAA
            'Basic turned to full upload will not be buffered (after reinit)
            If Me.WPCGECEnabled Then
                ' WPCGECEnabled is always False on CPUs older than TURBO1, so those controllers
                ' can reach only LOADED_BASIC or one of the full modes here.
                caaMode = CAAModes.ACTIVE_BASIC
            Else
                ' P1188 is consulted only when basic compensation is not active. A reply of
                ' exactly 1 marks the basic table as loaded; any other reply leaves DISABLED.
                If SendQueryInt("P1188") = 1 Then
                    caaMode = CAAModes.LOADED_BASIC
                End If
            End If

            'CAA DPRAM
            Select Case Me.TalkCmc.Controller.Communication.Device.CAAStatus()
                ' A status of 0 overrides whatever the basic check found. For example, a
                ' controller with active basic and active full compensation reports ACTIVE_FULL.
                Case 0
                    'CAA FULL Compensation activated
                    caaMode = CAAModes.ACTIVE_FULL
                ' Status -300 changes the result only when the basic check left a value ordered
                ' below LOADED_BASIC. For example, a LOADED_BASIC result from P1188 = 1 is kept
                ' even though the full table reports loaded.
                Case -300
                    'CAA FULL Compensation table successfully loaded
                    If caaMode < CAAModes.LOADED_BASIC Then
                        caaMode = CAAModes.LOADED_FULL
                    End If
            End Select

            Return caaMode
        End Get
    End Property

    ''' <summary>
    ''' Reset previously buffered mode.
    ''' </summary>
    Public Sub Reinit()

        ' Only clears the cache; nothing is sent to the controller, and the next ModeBuffered read
        ' queries again.
        _ModeBuffered = CAAModes.UNDEFINED

    End Sub

    ''' <summary>
    ''' Get list of possible modes (depending on current firmware).
    ''' </summary>
    Public ReadOnly Property ModeOptions() As List(Of CAAModes)
        Get
            Dim list As New List(Of CAAModes)

            ' DISABLED and ACTIVE_FULL are always offered. With firmware 31.40 the list is
            ' DISABLED, ACTIVE_FULL; from 31.45 on, ACTIVE_BASIC sits between them.
            list.Add(CAAModes.DISABLED)

            'Basic comp is only available for firmware >= 31.45
            If Me.TalkCmc.SoftwareVersion >= FW_VERSION_LIMIT_STAGE1 Then
                list.Add(CAAModes.ACTIVE_BASIC)
            End If

            'Full comp
            list.Add(CAAModes.ACTIVE_FULL)

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Get list of requirements (depending on current firmware, hardware version), a controller feature might not meet.
    ''' </summary>
    Public ReadOnly Property CheckRequirements() As List(Of CAARequirements)
        Get
            ' Each check adds its entry independently, so the list holds zero to three
            ' requirements, in the order firmware, DPRAM buffers, Ethernet device.
            Dim list As New List(Of CAARequirements)

            'Check only for ethertcp connection
            If Me.TalkCmc.Controller.Communication.CommunicationSetting.Connection.Type = Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Types.Rs232 Then
                ' Serial connections skip every check and get an empty list, so an empty result
                ' does not by itself mean that all requirements are met.
                Return list
            End If

            'Firmware version check
            If Me.TalkCmc.SoftwareVersion < FW_VERSION_LIMIT_STAGE1 Then
                list.Add(CAARequirements.REQUIRES_CONTROLLER_FIRMWARE_UPGRADE_FOR_CONTROLLERBASED_CAA)
            End If

            'Dpram check
            If Me.TalkCmc.DPRAMBufferEnabled = False Then
                list.Add(CAARequirements.REQUIRES_DPRAM_BUFFERS_ENABLED)
            End If

            'Ethernet check
            If Me.TalkCmc.Controller.Communication.Device.Type <> BrileLin.Driver.Communication.DeviceTypes.Ethernet Then
                ' Compares the device type of the active communication object, which is separate
                ' from the configured connection type tested above.
                list.Add(CAARequirements.REQUIRES_CONNECTION_TYPE_ETHERNET)
            End If

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Get or set controller compensation in basic mode (using calibration certificates).
    ''' </summary>
    Public Property WPCGECEnabled() As Boolean
        Get
            ' Controllers older than TURBO1 always report basic compensation off, without a query.
            ' On newer CPUs only a P1154 value of exactly 1 counts as on.
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return False
            ElseIf SendQueryInt("P1154") = 1 Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal Value As Boolean)

            ' On older CPUs the setter does nothing at all, and the mode cache is left untouched
            ' as well.
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return
            End If

            If Value Then
                SendAssignment("P1154", "1")
            Else
                SendAssignment("P1154", "0")
            End If
            ' Clears the cached mode because toggling P1154 changes what Mode reports, which moves
            ' between ACTIVE_BASIC and the other results.
            _ModeBuffered = CAAModes.UNDEFINED
        End Set

    End Property

    ''' <summary>
    ''' Linear workpiece compensation is switched by controller variable I51. Only a reply of
    ''' exactly 1 reads as enabled, the setter sends the raw I51=1 or I51=0 command, and no CPU or
    ''' firmware guard applies.
    ''' </summary>
    Public Property WPCLinearCompEnabled() As Boolean
        Get
            Dim fCompSate As Double

            fCompSate = SendQuery("I51")
            If fCompSate = 1 Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal bEnable As Boolean)
            If bEnable Then
                Send("I51=1")
            Else
                Send("I51=0")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Get correction table for given axis, including correct scaling and offset.
    ''' </summary>
    Public Function WPCLinearComp1DTable(ByVal motor As CmcMotors, ByVal scaleRes As Double, ByVal limitNegative As Double, ByVal limitPositive As Double) As Double(,)
        ' Returns Nothing on any parse or length failure. Otherwise it returns the table produced
        ' by CompTable1D.Decipher from the controller's raw integer entries and the scaling and
        ' limits worked out below.
        Dim sList As String
        Dim sListDef As String
        Dim sListDefArr() As String
        Dim nNumTableValues, nTableOffset As Integer
        Dim pnTable() As Integer
        Dim fScaleResCurrent As Double
        Dim fTableLengthDefault As Double
        Dim nI As Integer

        'Read scaling and offset from controller
        sListDef = Send("#" & CType(motor, Integer) & " LIST COMP DEF")
        ' The COMP DEF reply is split on commas, with field 0 taken as the number of table entries
        ' and field 3 as the table offset. A missing field or non-integer text ends the call with
        ' Nothing.
        sListDefArr = Split(sListDef, ",")
        Try
            nNumTableValues = Convert.ToInt32(sListDefArr(0))
            nTableOffset = Convert.ToInt32(sListDefArr(3))
        Catch ex As Exception
            nNumTableValues = 0
            nTableOffset = 0
            Return Nothing
        End Try

        ' Derived scale. For example, offset 1000 with scaleRes 0.5 over 100 entries gives 1000 *
        ' 0.5 / 100 = 5.
        fScaleResCurrent = nTableOffset * scaleRes / nNumTableValues

        'Read comp table from controller
        sList = Send("#" & CType(motor, Integer) & " LIST COMP")
        ' Carriage returns become spaces so the whole listing splits on one separator. Repeated
        ' separators leave empty tokens, and an empty token among the first nNumTableValues fails
        ' Convert.ToInt32, which returns Nothing.
        sList = sList.Replace(vbCr, " ")
        sListDefArr = Split(sList, " ")
        ' Fewer tokens than declared entries means the listing cannot supply every value, so no
        ' table is returned.
        If sListDefArr.Length < nNumTableValues Then
            Return Nothing
        End If

        ReDim pnTable(nNumTableValues)
        Try
            ' Only the first nNumTableValues tokens are parsed; any further tokens in the reply
            ' are ignored.
            For nI = 0 To nNumTableValues - 1
                pnTable(nI) = Convert.ToInt32(sListDefArr(nI))
            Next
        Catch ex As Exception
            Return Nothing
        End Try

        'Get default ranges from Comp1DTableRanges
        Dim limit() As Double
        ' Me(motor) calls the default indexer Comp1DTableRanges, which yields this motor's
        ' negative and positive limits.
        limit = Me(motor)
        fTableLengthDefault = 0.000001
        ' When both stored limits lie within 1e-6 of zero, the caller's limitNegative and
        ' limitPositive are used instead. This happens, for example, on pre-TURBO1 controllers,
        ' where the indexer returns {0, 0}.
        If System.Math.Abs(limit(0)) < fTableLengthDefault And System.Math.Abs(limit(1)) < fTableLengthDefault Then
            limit(0) = limitNegative
            limit(1) = limitPositive
        End If

        ' The parsed integers, the caller's scaleRes, the chosen limits and the derived scale are
        ' all passed to CompTable1D.Decipher, whose result is returned unchanged.
        Return CompTable1D.Decipher(pnTable, scaleRes, limit(0), limit(1), fScaleResCurrent, nNumTableValues)
    End Function

    ''' <summary>
    ''' Get or set maximum negative and positive limit (tablesize) used by all comp tables in controller.
    ''' </summary>
    Default Public Property Comp1DTableRanges(ByVal motor As CmcMotors) As Double()
        Get
            ' Pre-TURBO1 controllers get a fixed {0, 0}, which WPCLinearComp1DTable treats as no
            ' stored range.
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return New Double() {0.0, 0.0}
            End If

            ' Index 0 holds the negative limit and index 1 the positive limit.
            Dim fRanges(1) As Double

            'Get current values
            If SendQuery("P1743") <> 0 And SendQuery("P1745") <> 0 And SendQuery("P1747") <> 0 Then
                ' In VB, & binds more loosely than +, so the number is computed before
                ' concatenation. For a motor whose enum value is 2, this reads P1745 and P1746.
                ' This P17xx set is used only when P1743, P1745 and P1747 are all non-zero.
                fRanges(0) = SendQuery("P17" & 43 + 2 * (motor - 1))
                fRanges(1) = SendQuery("P17" & 44 + 2 * (motor - 1))
            Else
                ' Otherwise the P20xx pair is read; for a motor value of 2 that is P2086 and
                ' P2087.
                fRanges(0) = SendQuery("P20" & 84 + 2 * (motor - 1))
                fRanges(1) = SendQuery("P20" & 85 + 2 * (motor - 1))
            End If

            Return fRanges

        End Get
        Set(ByVal Value As Double())
            ' Writes are ignored on pre-TURBO1 CPUs. Otherwise only the P20xx pair is written, the
            ' pair the getter falls back to, and Value must hold at least two elements.
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return
            End If

            'Set new values
            SendAssignment("P20" & 84 + 2 * (motor - 1), Value(0))
            SendAssignment("P20" & 85 + 2 * (motor - 1), Value(1))

        End Set
    End Property

    ''' <summary>
    ''' Per-motor step value stored at P2080 plus the motor's enum value minus one; for example,
    ''' value 3 addresses P2082. Pre-TURBO1 reads return 0 and writes are ignored.
    ''' </summary>
    Public Property Comp1DTableStep(ByVal motor As CmcMotors) As Double
        Get
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return 0.0
            Else
                Return SendQuery("P20" & 80 + (motor - 1))
            End If

        End Get
        Set(ByVal Value As Double)
            If Me.Controller.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                Return
            Else
                SendAssignment("P20" & 80 + (motor - 1), Value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Squareness compensation counts as on only when chain mode P759 is above 0 and at least one
    ''' of the XY, XZ or ZY values (P764, P765, P766, also exposed by WPCSquarenessXY, XZ and ZY) is
    ''' non-zero. With P759 at 0, those values are not queried.
    ''' </summary>
    Public ReadOnly Property WPCSquarenessCompEnabled() As Boolean
        Get
            Dim fChainMode As Double
            Dim fWPCSqXY, fWPCSqXZ, fWPCSqZY As Double


            fChainMode = Me.SendQuery("P759")

            If fChainMode > 0 Then

                fWPCSqXY = Me.SendQuery("P764")
                fWPCSqXZ = Me.SendQuery("P765")
                fWPCSqZY = Me.SendQuery("P766")

                If fWPCSqXY <> 0 Or fWPCSqXZ <> 0 Or fWPCSqZY <> 0 Then
                    Return True
                Else
                    Return False
                End If


            Else
                Return False
            End If
        End Get
    End Property

    Public Property WPCSquarenessCompMode() As CAASquarenessMode
        Get
            ' Maps P759 values 3, 2, 1 and 0 to chain orders. The setter writes Convert.ToInt32 of
            ' the enum, so a round trip relies on CAASquarenessMode using those same numbers.
            Select Case SendQueryInt("P759")
                Case 3
                    Return CAASquarenessMode.CHAIN_XZY
                Case 2
                    Return CAASquarenessMode.CHAIN_XYZ
                Case 1
                    Return CAASquarenessMode.CHAIN_YXZ
                Case 0
                    Return CAASquarenessMode.DISABLED
            End Select
        End Get
        Set(ByVal emode As CAASquarenessMode)
            SendAssignment("P759", Convert.ToInt32(emode))
        End Set
    End Property

    Public Property WPCHADEnabled() As Boolean
        Get
            ' Firmware below 31.45 reads as disabled without a query, while the setter writes P750
            ' without a firmware check. Only a P750 value of exactly 1 reads as enabled.
            If Me.TalkCmc.SoftwareVersion < FW_VERSION_LIMIT_STAGE1 Then
                Return False    'HADC not supported for older version
            End If

            If SendQuery("P750") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Send("P750=1")
            Else
                Send("P750=0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The HAD parameters here and below map one-to-one to P751, P752, P753 and P761, with no CPU
    ''' or firmware guard.
    ''' </summary>
    Public Property WPCHADParam() As Double
        Get
            Return SendQuery("P751")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P751", Value)
        End Set
    End Property
    Public Property WPCHADGravityCenterArm() As Double
        Get
            Return SendQuery("P752")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P752", Value)
        End Set
    End Property
    Public Property WPCHADDistProbeMountGC() As Double
        Get
            Return SendQuery("P753")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P753", Value)
        End Set
    End Property
    Public Property WPCHADDistSecAxisHomeBase() As Double
        Get
            Return SendQuery("P761")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P761", Value)
        End Set
    End Property

    Public ReadOnly Property WPCTempCompAxesEnabled() As Boolean
        Get
            ' Temperature compensation can count as on only for TURBO1 or newer CPUs running
            ' firmware 31.45 or higher; the CPU types are compared as integers.
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return False
            End If

            If Me.TalkCmc.SoftwareVersion < FW_VERSION_LIMIT_STAGE1 Then
                Return False
            End If

            ' All eight variables are fetched in one SendQuery call, with fValues in the order of
            ' the names given. Only the first four, P1150 to P1153 (the X, Y, Z and R thermal
            ' expansion coefficients), decide the result, and any non-zero one among them returns
            ' True.
            Dim fValues() As Double = SendQuery(New String() {"P1150", "P1151", "P1152", "P1153", "P1155", "P1156", "P1157", "P1158"})
            If fValues(0) <> 0 Or fValues(1) <> 0 Or fValues(2) <> 0 Or fValues(3) <> 0 Then
                Return True
            End If

            Return False

        End Get
    End Property

    Public Property WPCSquarenessXY() As Double
        Get
            Return SendQuery("P764")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P764", Value)
        End Set
    End Property
    Public Property WPCSquarenessXZ() As Double
        Get
            Return SendQuery("P765")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P765", Value)
        End Set
    End Property
    Public Property WPCSquarenessZY() As Double
        Get
            Return SendQuery("P766")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P766", Value)
        End Set
    End Property


    ''' <summary>
    ''' Each thermal coefficient and temperature property from here on maps to one of P1150 to
    ''' P1158, skipping P1154, which belongs to WPCGECEnabled. Reads return 0 and writes are ignored
    ''' on pre-TURBO1 CPUs.
    ''' </summary>
    Public Property WPCThermalExpansionCoefficientX() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1150")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1150", Value)
        End Set
    End Property

    Public Property WPCThermalExpansionCoefficientY() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1151")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1151", Value)
        End Set
    End Property

    Public Property WPCThermalExpansionCoefficientZ() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1152")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1152", Value)
        End Set
    End Property

    Public Property WPCThermalExpansionCoefficientR() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1153")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1153", Value)
        End Set
    End Property

    Public Property WPCTemperatureX() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1155")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1155", Value)
        End Set
    End Property

    Public Property WPCTemperatureY() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1156")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1156", Value)
        End Set
    End Property

    Public Property WPCTemperatureZ() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1157")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1157", Value)
        End Set
    End Property

    Public Property WPCTemperatureR() As Double
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0.0
            End If
            Return SendQuery("P1158")
        End Get
        Set(ByVal Value As Double)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1158", Value)
        End Set
    End Property
    Public Property WPCTBusFixTemperature() As Boolean
        Get
            ' Unlike its neighbours, this property reads as True on a pre-TURBO1 CPU. Otherwise
            ' any P1159 value above 0 counts as set.
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return True
            End If

            If SendQueryInt("P1159") > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal bTemp As Boolean)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            If bTemp Then
                SendAssignment("P1159", "1")
            Else
                SendAssignment("P1159", "0")
            End If
        End Set
    End Property

    Public Sub WPCTBusClearSensorMapping()
        If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
            Return
        End If

        Dim index As Integer
        ' Zeroes P1381 to P1390, the ten variables behind the sensor mapping properties from X1
        ' through Air.
        For index = 81 To 90
            SendAssignment("P13" & index, "0")
        Next
    End Sub
    ''' <summary>
    ''' Sensor mapping channels are stored in P1381 to P1390 in the order X1, Y1, Z1, R1, X2, Y2,
    ''' Z2, R2, Part, Air. Pre-TURBO1 reads return 0 and writes are ignored.
    ''' </summary>
    Public Property WPCTBusSensorMappingX1() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1381")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1381", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingY1() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1382")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1382", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingZ1() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1383")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1383", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingR1() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1384")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1384", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingX2() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1385")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1385", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingY2() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1386")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1386", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingZ2() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1387")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1387", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingR2() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1388")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1388", nChan)
        End Set
    End Property

    Public Property WPCTBusSensorMappingPart() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1389")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1389", nChan)
        End Set
    End Property
    Public Property WPCTBusSensorMappingAir() As Integer
        Get
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return 0
            End If
            Return SendQueryInt("P1390")
        End Get
        Set(ByVal nChan As Integer)
            If CInt(Me.Controller.CpuType) < CInt(Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
                Return
            End If
            SendAssignment("P1390", nChan)
        End Set
    End Property

End Class
