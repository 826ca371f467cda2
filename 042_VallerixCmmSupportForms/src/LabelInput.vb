' A Label that shows a Short value as its text and colours its background by whether the value
' equals the current logic-one level, the logic-zero level, or neither. Turning on InvertedLogic
' swaps which of 0 and 1 counts as logic one. The colour and inversion setters set a changed flag
' and then assign Value to itself, so the display is redrawn even though the number did not
' change. A second output value, with its own inversion, is toggled between its two levels by
' clicks but never changes the text or colour.
Imports System.Drawing
Imports System.ComponentModel

Public Class LabelInput
    Inherits System.Windows.Forms.Label

    ''' <summary>
    ''' Both input and output start with one = 1 and zero = 0. The output changed-flag starts True,
    ''' so the first ValueOutput assignment is applied even when it equals the initial 0.
    ''' </summary>
    Public Sub New()
        pLogic1 = 1
        pLogic0 = 0

        pLogic1Output = 1
        pLogic0Output = 0

        pLogicChangedOutput = True
    End Sub
    Dim v As Short 'Represents Digits 0,1,2,3,4,5,6,7,8,9 looking different,  _
    'depending whether Value is not the Logic1 or equal to Logic1 Option.
    Dim pInvertedLogic As Boolean
    Dim pLogic1 As Short
    Dim pLogic0 As Short
    Dim pLogicChanged As Boolean

    Public Property Value() As Short
        Get
            Return v
        End Get
        Set(ByVal Val As Short)
            ' The flags let an unchanged value through after an inversion or colour change. Both
            ' are cleared before the redraw, so the next assignment of the same value is skipped
            ' again.
            If Not (Val = v) Or pLogicChanged = True Or pColorChanged = True Then
                pLogicChanged = False
                pColorChanged = False
                v = Val
                ' The text shows the raw number, not its logical meaning. With InvertedLogic on
                ' and v = 1, pLogic0 is 1, so the label reads "1" on ColorInactive. A value such
                ' as 5 matches neither level and shows "?" on ColorUndefined.
                If (v = pLogic1) Then 'Logic One is True
                    Me.BackColor = ColorActive
                    ' The Integer is converted implicitly to its decimal text.
                    Me.Text = CInt(v)
                ElseIf v = pLogic0 Then 'Logic One is False
                    Me.BackColor = ColorInactive
                    Me.Text = CInt(v)
                Else
                    Me.BackColor = ColorUndefined
                    Me.Text = "?"
                End If
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property InvertedLogic() As Boolean
        Get
            Return pInvertedLogic
        End Get
        Set(ByVal Val As Boolean)
            ' Only a real change swaps the levels. Raising pLogicChanged before Value = v forces
            ' the Value setter to recolour the unchanged number.
            If Not (Val = pInvertedLogic) Then
                pInvertedLogic = Val
                If pInvertedLogic = True Then
                    pLogic1 = 0 'False
                    pLogic0 = 1 'True
                Else
                    pLogic1 = 1 'True
                    pLogic0 = 0 'False
                End If
                pLogicChanged = True
                Value = v
            End If
        End Set
    End Property

    'OutPut
    Dim vo As Short 'Represents Digits 0,1,2,3,4,5,6,7,8,9 looking different,  _
    'depending whether Value is not the Logic1 or equal to Logic1 Option.
    Dim pInvertedLogicOutput As Boolean
    Dim pLogic1Output As Short
    Dim pLogic0Output As Short
    Dim pLogicChangedOutput As Boolean

    Public Property ValueOutput() As Short
        Get
            Return vo
        End Get
        Set(ByVal Val As Short)
            ' This follows the same guard pattern as Value, but the result only invalidates the
            ' label; text and colour come from Value alone.
            If Not (Val = vo) Or pLogicChangedOutput = True Then
                pLogicChangedOutput = False
                vo = Val
                If (vo = pLogic1Output) Then 'Logic One is True
                ElseIf vo = pLogic0Output Then 'Logic One is False
                Else
                End If
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property InvertedLogicOutput() As Boolean
        Get
            Return pInvertedLogicOutput
        End Get
        Set(ByVal Val As Boolean)
            If Not (Val = pInvertedLogicOutput) Then
                pInvertedLogicOutput = Val
                If pInvertedLogicOutput = True Then
                    pLogic1Output = 0 'False
                    pLogic0Output = 1 'True
                Else
                    pLogic1Output = 1 'True
                    pLogic0Output = 0 'False
                End If
                pLogicChangedOutput = True
                ValueOutput = vo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flips vo between the output levels, and any value outside them goes to logic one. For
    ''' example, with inverted output (one = 0) and vo = 7, vo becomes 0. The field is written
    ''' directly, so the ValueOutput setter does not run. The base call comes last, so Click
    ''' handlers already see the new ValueOutput.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        If vo = pLogic1Output Then
            vo = pLogic0Output
        ElseIf vo = pLogic0Output Then
            vo = pLogic1Output
        Else
            vo = pLogic1Output
        End If
        MyBase.OnClick(e)
    End Sub

#Region "Color"
    'Colors
    Const COLORACTIVE_DEFAULT As String = "Lime"
    ''' <summary>
    ''' These colour names are parsed by the Color type converter; "Control" is the system control
    ''' colour.
    ''' </summary>
    Const COLORINACTIVE_DEFAULT As String = "Control"
    Const COLORUNDEFINED_DEFAULT As String = "Yellow"

    Dim pColorChanged As Boolean
    Dim pColorActive As Color
    Dim pColorInactive As Color
    Dim pColorUndefined As Color

    ''' <summary>
    ''' The getter fills an empty colour from the default name on first read. The DefaultValue
    ''' attribute lets the designer skip serialising that default. The setter always raises
    ''' pColorChanged and reassigns Value, so the current number is recoloured at once.
    ''' </summary>
    <DefaultValue(GetType(Color), COLORACTIVE_DEFAULT)> Public Property ColorActive() As Color
        Get
            If pColorActive.IsEmpty = True Then
                pColorActive = TypeDescriptor.GetConverter(pColorActive).ConvertFromString(COLORACTIVE_DEFAULT)
            End If
            Return pColorActive
        End Get
        Set(ByVal Value As Color)
            pColorActive = Value
            pColorChanged = True
            Me.Value = Me.v
        End Set
    End Property

    <DefaultValue(GetType(Color), COLORINACTIVE_DEFAULT)> Public Property ColorInactive() As Color
        Get
            If pColorInactive.IsEmpty = True Then
                pColorInactive = TypeDescriptor.GetConverter(pColorInactive).ConvertFromString(COLORINACTIVE_DEFAULT)
            End If
            Return pColorInactive
        End Get

        Set(ByVal Value As Color)
            pColorInactive = Value
            pColorChanged = True
            Me.Value = Me.v
        End Set
    End Property

    <DefaultValue(GetType(Color), COLORUNDEFINED_DEFAULT)> Public Property ColorUndefined() As Color
        Get
            If pColorUndefined.IsEmpty = True Then
                pColorUndefined = TypeDescriptor.GetConverter(pColorUndefined).ConvertFromString(COLORUNDEFINED_DEFAULT)
            End If
            Return pColorUndefined
        End Get
        Set(ByVal Value As Color)
            pColorUndefined = Value
            pColorChanged = True
            Me.Value = Me.v
        End Set
    End Property
#End Region 'Color

End Class
