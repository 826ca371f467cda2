''' <summary>
''' Wizard page for emergency I/O that reports itself visible only when variable P1020 is "4" or
''' "5"; that check also labels its output and input items, so their keys are set only after
''' OnIsVisible returns True.
''' </summary>
Public Class WizzardIoEmergency2040
    Inherits WizzContent

    ''' <summary>
    ''' Shared key for this page; Key returns it converted to Integer.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_EMERGENCY_IO_2040
#Region "Basics"
    ''' <summary>
    ''' This page asks for no motor selection and no mode controls.
    ''' </summary>
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Emergency I/O"
        End Get
    End Property

    Public Overrides ReadOnly Property IsModeControlsNeeded() As Vallerix.Cmm.Support.Services.ModeControls
        Get
            Return Vallerix.Cmm.Support.Services.ModeControls.None
        End Get
    End Property
#End Region
#Region "Initalization of values"
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        Dim target As String = "P1020"
        If variables.ContainsKey(target) Then
            ' Exact string match, so "04" or " 4" gives False, as does a missing P1020.
            If variables(target) = "4" Or variables(target) = "5" Then
                ' Labels are reassigned on every visible check.
                bOutAir.ItemKey = "Air valve"
                bOutBrake1.ItemKey = "Brake 1"
                bOutBrake2.ItemKey = "Brake 2"
                bOutOverride.ItemKey = "Override"
                bOutEnableEmergStop2.ItemKey = "Enable EmergStop 2"

                lInputAirSensor.ItemKey = "Air sensor"
                lInputEmergExt.ItemKey = "Emerg Ext"
                lInputEmergIn1.ItemKey = "Emerg In 1"
                lInputEmergIn2.ItemKey = "EmergStop 2"
                lInputEmergPower.ItemKey = "Emerg power"
                lInputEmergRelais.ItemKey = "Emerg relais"
                lInputLimitSwitchX.ItemKey = "Emerg switch X"
                lInputLimitSwitchY.ItemKey = "Emerg switch Y"
                lInputLimitSwitchZ.ItemKey = "Emerg switch Z"
                lInputPowerRelais.ItemKey = "Power relais"

                Return True
            End If
        End If
        ' On False, no item keys are changed.
        Return False
    End Function
#End Region


    ''' <summary>
    ''' Nothing runs on the dispatch thread.
    ''' </summary>
    Public Overrides Sub OnDispatch_Thread()
    End Sub

End Class
