''' <summary>
''' Groups the per-option helper objects (CAA, PHS, rotary, twin drive, dual scale, probe, milling,
''' AV board), each built once in the constructor around the same Cmc and handed out through
''' read-only properties. It also derives and sets the fourth-axis definition by combining the
''' rotary, milling, twin-drive and dual-scale helpers, and caches the last derived or written value
''' in _axis4Definition. Firmware version thresholds decide how milling and dual-scale modes map to
''' each Axis4Type. The remaining properties read and write probe-related controller variables
''' directly.
''' </summary>
Public Class Options
    Inherits CmcHelper

    Private _caa As OptCAA
    Private _phs As OptPHS
    Private _rotary As OptRotary
    Private _twinDrive As OptTwinDrive
    Private _dualScale As OptDualScale
    Private _probe As Probe
    Private _milling As OptMilling
    Private _avboard As OptAvBoard

    ''' <summary>
    ''' Last fourth-axis definition derived by the Axis4Definition getter or written by its setter;
    ''' it stays Undefined until one of them runs. Changes made directly through the Rotary,
    ''' Milling, TwinDrive or DualScale helpers do not update it.
    ''' </summary>
    Private _axis4Definition As Axis4Type = Axis4Type.Undefined

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)

        ' Each helper is created once here, and the read-only properties below always return these
        ' same instances.
        _caa = New OptCAA(cmc)
        _phs = New OptPHS(cmc)
        _rotary = New OptRotary(cmc)
        _twinDrive = New OptTwinDrive(cmc)
        _dualScale = New OptDualScale(cmc)
        _probe = New Probe(cmc)
        _milling = New OptMilling(cmc)
        _avboard = New OptAvBoard(cmc)
    End Sub

    Public ReadOnly Property CAA() As OptCAA
        Get
            Return _caa
        End Get
    End Property


    Public ReadOnly Property PHS() As OptPHS
        Get
            Return _phs
        End Get
    End Property

    ''' <summary>
    ''' Provides access to all settings belongig to the rotation table feature of the controller.
    ''' </summary>
    Public ReadOnly Property Rotary() As OptRotary
        Get
            Return _rotary
        End Get
    End Property

    Public ReadOnly Property TwinDrive() As OptTwinDrive
        Get
            Return _twinDrive
        End Get
    End Property
    Public ReadOnly Property DualScale() As OptDualScale
        Get
            Return _dualScale
        End Get
    End Property

    Public ReadOnly Property Probe() As Probe
        Get
            Return _probe
        End Get
    End Property

    ''' <summary>
    ''' Access settings for controller's milling option.
    ''' </summary>
    Public ReadOnly Property Milling() As OptMilling
        Get
            Return _milling
        End Get
    End Property

    Public ReadOnly Property AVBoard() As OptAvBoard

        Get
            Return _avboard
        End Get
    End Property

    ''' <summary>
    ''' Get the 4th axis definition from buffered variable or query it from the controller.
    ''' </summary>
    Public ReadOnly Property Axis4DefinitionBuffered() As Axis4Type
        Get
            ' On first use the full getter runs and fills the cache as a side effect. After that,
            ' the cached value is returned with no controller queries.
            If _axis4Definition = Axis4Type.Undefined Then
                Return Me.Axis4Definition
            Else
                Return _axis4Definition
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get or set the 4th axis definition on the controller.
    ''' </summary>
    Public Property Axis4Definition() As Axis4Type
        Get

            'Initialisation
            _axis4Definition = Axis4Type.None

            'Determine mode on controller
            If _rotary.RotEnable Then
                ' Rotary is checked first, ahead of milling, twin drive and dual scale, so the
                ' first matching option wins; the clamp flag picks between the two rotary types.
                If _rotary.RotClampEnabled Then
                    _axis4Definition = Axis4Type.RotaryTableWithClamp
                Else
                    _axis4Definition = Axis4Type.RotaryTable
                End If

            ElseIf _milling.Mode = MillingModes.VELOCITY_CONTROLLED Then
                ' For firmware strictly between 30.35 and 30.37, for example 30.36, milling mode
                ' meanings are swapped: VELOCITY_CONTROLLED reads as MillingVoltageOutput, and
                ' VOLTAGE_OUTPUT below reads as MillingVelocityControlled.
                If Me.TalkCmc.SoftwareVersion < 30.37 And Me.TalkCmc.SoftwareVersion > 30.35 Then
                    _axis4Definition = Axis4Type.MillingVoltageOutput     ' -> M 36 for voltage_output
                Else
                    _axis4Definition = Axis4Type.MillingVelocityControlled     ' -> M 36 for velocity_controlled
                End If

            ElseIf _milling.Mode = MillingModes.VOLTAGE_OUTPUT Then
                If Me.TalkCmc.SoftwareVersion < 30.37 And Me.TalkCmc.SoftwareVersion > 30.35 Then
                    _axis4Definition = Axis4Type.MillingVelocityControlled     ' -> M 36 for velocity_controlled
                Else
                    _axis4Definition = Axis4Type.MillingVoltageOutput     ' -> M 36 for voltage_output
                End If

            ElseIf _twinDrive.TwinXEnabled Then
                _axis4Definition = Axis4Type.TwinDriveX

            ElseIf _twinDrive.TwinYEnabled Then
                _axis4Definition = Axis4Type.TwinDriveY

            ElseIf _dualScale.Mode = DualScaleModes.ENABLED Then       'Y dualscale
                ' Both ENABLED and DUAL_Y_SCALE report DualScaleY, which matches the setter
                ' writing ENABLED on firmware below 31.1199.
                _axis4Definition = Axis4Type.DualScaleY
            ElseIf _dualScale.Mode = DualScaleModes.DUAL_X_SCALE Then      'X scale  
                _axis4Definition = Axis4Type.DualScaleX
            ElseIf _dualScale.Mode = DualScaleModes.DUAL_Y_SCALE Then       'Y dualscale
                _axis4Definition = Axis4Type.DualScaleY
            End If

            Return _axis4Definition
        End Get
        Set(ByVal nTargetMode As Axis4Type)

            ' Rotary, clamp, milling and dual scale are switched off before the target is applied.
            ' The twin-drive flags are only set for their own targets and are left alone
            ' otherwise.
            _rotary.RotEnable = False
            _rotary.RotClampEnabled = False
            _milling.Mode = MillingModes.DISABLED
            _dualScale.Mode = DualScaleModes.DISABLED

            Select Case nTargetMode
                Case Axis4Type.None
                Case Axis4Type.RotaryTable
                    _rotary.RotEnable = True
                Case Axis4Type.RotaryTableWithClamp
                    _rotary.RotEnable = True
                    _rotary.RotClampEnabled = True
                Case Axis4Type.MillingVelocityControlled
                    ' Uses the same firmware window as the getter: on 30.36 the opposite
                    ' controller mode is written, so reading back yields the requested type.
                    If Me.TalkCmc.SoftwareVersion < 30.37 And Me.TalkCmc.SoftwareVersion > 30.35 Then
                        _milling.Mode = MillingModes.VOLTAGE_OUTPUT     ' -> M 36 for voltage_output
                    Else
                        _milling.Mode = MillingModes.VELOCITY_CONTROLLED     ' -> M 36 for velocity_controlled
                    End If
                Case Axis4Type.MillingVoltageOutput
                    ' On 30.36, VELOCITY_CONTROLLED is written. On firmware up to 30.35, milling
                    ' stays DISABLED. From 30.37 on, VOLTAGE_OUTPUT is written.
                    If Me.TalkCmc.SoftwareVersion < 30.37 And Me.TalkCmc.SoftwareVersion > 30.35 Then
                        _milling.Mode = MillingModes.VELOCITY_CONTROLLED     ' -> M 36 for velocity_controlled
                    ElseIf Me.TalkCmc.SoftwareVersion < 30.36 Then
                        _milling.Mode = MillingModes.DISABLED
                    Else
                        _milling.Mode = MillingModes.VOLTAGE_OUTPUT     ' -> M 36 for voltage_output
                    End If
                Case Axis4Type.TwinDriveX
                    _twinDrive.TwinXEnabled = True
                Case Axis4Type.TwinDriveY
                    _twinDrive.TwinYEnabled = True
                Case Axis4Type.DualScaleX
                    _dualScale.Mode = DualScaleModes.DUAL_X_SCALE
                Case Axis4Type.DualScaleY
                    ' For example, firmware 31.10 writes ENABLED, while 31.12 writes DUAL_Y_SCALE.
                    If Me.TalkCmc.SoftwareVersion < 31.1199 Then
                        _dualScale.Mode = DualScaleModes.ENABLED
                    Else
                        _dualScale.Mode = DualScaleModes.DUAL_Y_SCALE
                    End If
            End Select
            ' The cache takes the requested type even where the written controller state differs.
            ' For example, MillingVoltageOutput on firmware 30.35 leaves milling DISABLED but
            ' caches MillingVoltageOutput.
            _axis4Definition = nTargetMode
        End Set
    End Property

    Public ReadOnly Property Axis4Options() As List(Of Axis4Type)
        Get
            Dim list As New List(Of Axis4Type)

            ' MillingVoltageOutput is not in this list.
            list.Add(Axis4Type.None)
            list.Add(Axis4Type.RotaryTable)
            list.Add(Axis4Type.RotaryTableWithClamp)
            list.Add(Axis4Type.TwinDriveX)
            list.Add(Axis4Type.TwinDriveY)
            list.Add(Axis4Type.MillingVelocityControlled)
            list.Add(Axis4Type.DualScaleY)
            ' DualScaleX is offered only from firmware 31.1199, the same threshold at which the
            ' setter writes DUAL_Y_SCALE for DualScaleY.
            If Me.TalkCmc.SoftwareVersion >= 31.1199 Then
                list.Add(Axis4Type.DualScaleX)
            End If

            Return list
        End Get
    End Property


    ''' <summary>
    ''' Get or set the type of first probe attached to the controller.
    ''' </summary>
    Public Property ProbeType1() As ProbeType
        Get
            ' Probe types are stored at P781, P783 and P784; P782, between them, holds the probe
            ' interface type read by ProbeInterface.
            Return SendQuery("P781")
        End Get
        Set(ByVal value As ProbeType)
            SendAssignment("P781", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the type of second probe attached to the controller.
    ''' </summary>
    Public Property ProbeType2() As ProbeType
        Get
            Return SendQuery("P783")
        End Get
        Set(ByVal value As ProbeType)
            SendAssignment("P783", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the type of third probe attached to the controller.
    ''' </summary>
    Public Property ProbeType3() As ProbeType
        Get
            Return SendQuery("P784")
        End Get
        Set(ByVal value As ProbeType)
            SendAssignment("P784", value)
        End Set
    End Property


    ''' <summary>
    ''' Get or set activation state of PHC10.
    ''' </summary>
    <Obsolete("PHC10 option not implemented any more")>
    Public Property PHC10() As Boolean
        Get
            If SendQuery("P298") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' IIf returns an Object, so the assignment receives a boxed 1 or 0.
            SendAssignment("P298", IIf(value, 1, 0))
        End Set
    End Property


    ''' <summary>
    ''' Get or set the type of probe interface in use.
    ''' </summary>
    Public Property ProbeInterface() As ProbeInterfaceTypes
        Get
            ' Enum values are written as their numbers, and the numeric reply is converted back to
            ' the enum on read; the same applies to ProbeChangeMode with P790.
            Return SendQuery("P782")
        End Get
        Set(ByVal value As ProbeInterfaceTypes)
            SendAssignment("P782", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the type of probe (change) to be used.
    ''' </summary>
    Public Property ProbeChangeMode() As ProbeChangeModes
        Get
            Return SendQuery("P790")
        End Get
        Set(ByVal value As ProbeChangeModes)
            SendAssignment("P790", value)
        End Set
    End Property


End Class
