''' <summary>
''' Numeric entry box that keeps its own Minimum and Maximum while the base control's bounds are
''' opened to the full Decimal range, so values outside the limits are accepted and shown in red
''' rather than clamped. Typing puts the box into an editing state with gray text; Enter or losing
''' focus commits the current value and text, and Escape puts the committed value back. A baseline
''' value, set through the Value property, drives HasChanges and the optional yellow background.
''' Further options derive the shown decimal places from the value and the spin increment from the
''' limit range.
''' </summary>
Public Class NumericUpDown
    Inherits System.Windows.Forms.NumericUpDown

    ' internal values
    Private m_ValueEditing As Boolean
    Private m_ValueCommitted As Decimal
    Private m_TextCommitted As String
    Private m_Minimum As Decimal
    Private m_Maximum As Decimal
    Private m_TextColor As Color = SystemColors.WindowText
    Private m_ProgValueChange As Boolean
    Private m_AutoIncrement As Boolean
    Private m_InitialValue As Decimal
    Private m_hasChanges As Boolean
    Private m_hasChangesColoring As Boolean
    Private m_backColor As Color
    Private m_AutoDecimalPlaces As Boolean = True
    Private m_CheckLimits As Boolean

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(Optional ByVal checkLimits As Boolean = True)
        MyBase.New()
        ' The base defaults are kept as the shown limits before the base bounds are widened, so
        ' the base control never clamps a value.
        m_Minimum = MyBase.Minimum
        m_Maximum = MyBase.Maximum
        MyBase.Minimum = Decimal.MinValue
        MyBase.Maximum = Decimal.MaxValue
        m_CheckLimits = checkLimits
    End Sub

    Public Overrides Sub DownButton()
        ValueEditing = False
        MyBase.DownButton()
    End Sub

    Public Overrides Sub UpButton()
        ValueEditing = False
        MyBase.UpButton()
    End Sub

    Protected Overrides Sub UpdateEditText()
        MyBase.UpdateEditText()
    End Sub

    Protected Overrides Sub ValidateEditText()
        MyBase.ValidateEditText()
    End Sub

    Protected Overrides Sub OnTextBoxKeyDown(ByVal source As Object, ByVal e As KeyEventArgs)
        MyBase.OnTextBoxKeyDown(source, e)
    End Sub

    Protected Overrides Sub OnTextBoxKeyPress(ByVal source As Object, ByVal e As KeyPressEventArgs)
        MyBase.OnTextBoxKeyPress(source, e)
    End Sub

    Protected Overrides Sub OnTextBoxLostFocus(ByVal source As Object, ByVal e As EventArgs)
        MyBase.OnTextBoxLostFocus(source, e)
    End Sub

    Private m_CallCount As Integer
    Protected Overrides Sub OnTextBoxTextChanged(ByVal source As Object, ByVal e As EventArgs)
        m_CallCount += 1
        If ValueEditing Then
            MyBase.OnTextBoxTextChanged(source, e)
        Else
            ' Outside editing, text changes skip the base handling and only record the current
            ' value and text as committed.
            ValueCommitted = MyBase.Value
            TextCommitted = Me.Text
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        m_CallCount += 1
        ' Enter commits and ends editing, Escape restores the text from the committed value, and
        ' any other key starts editing, which grays the text.
        If e.KeyCode = Keys.Enter Then
            ValueCommitted = MyBase.Value
            TextCommitted = Me.Text
            Me.Select(Me.Text.Length, 0)
            ValueEditing = False
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Text = ValueCommitted
            Me.Select(Me.Text.Length, 0)
            ValueEditing = False
        Else
            ValueEditing = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        m_CallCount += 1
        ValueCommitted = MyBase.Value
        TextCommitted = Me.Text
        ValueEditing = False
        MyBase.OnLostFocus(e)
        ' If the box was left empty, the committed value captured above is put back through Value,
        ' which also makes it the new baseline.
        If Me.Text = "" Then
            Me.Value = ValueCommitted
        End If
        Me.Select(1, 0)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnValidated(ByVal e As EventArgs)
        MyBase.OnValidated(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
        m_CallCount += 1
        ' Assignments made through the Value property set m_ProgValueChange, so they raise no
        ' ValueChanged event and skip the change check here.
        If Not m_ProgValueChange Then
            CheckHasChanges()
            MyBase.OnValueChanged(e)
        End If
        Dim dp As Integer
        Dim valueText As String
        Dim pt As Integer
        If m_AutoDecimalPlaces Then
            valueText = MyBase.Value.ToString(Globalization.NumberFormatInfo.InvariantInfo)
            ' Decimal places follow the value's invariant text: for 12.345, InStr finds the point
            ' at position 3 and dp = 6 - 3 = 3. Whole values give 0, and at most 7 places are
            ' shown.
            pt = InStr(valueText, Globalization.NumberFormatInfo.InvariantInfo.NumberDecimalSeparator)
            If pt > 0 Then
                dp = valueText.Length - pt
            Else
                dp = 0
            End If
            If dp > 7 Then dp = 7
            If MyBase.DecimalPlaces <> dp Then MyBase.DecimalPlaces = dp
        Else
            ' Here extra digits after a period are cut, not rounded: with DecimalPlaces 2, 1.2345
            ' gives pt 2, dp 4, and Remove(4) leaves 1.23; with DecimalPlaces 0, 5.7 becomes 5.
            valueText = MyBase.Value
            pt = InStr(valueText, ".")
            If pt > 0 Then
                If DecimalPlaces = 0 Then
                    valueText = valueText.Remove(pt - 1)
                    Me.Text = valueText
                Else
                    dp = valueText.Length - pt
                    If dp > DecimalPlaces Then
                        valueText = valueText.Remove(pt + DecimalPlaces)
                        Me.Text = valueText
                    End If
                End If
            End If
        End If
        If m_CheckLimits Then UpdateLimitColor()
    End Sub

    Private Sub UpdateLimitColor()
        ' Compares against the shadowed limits, not the base bounds, which were widened in the
        ' constructor.
        If MyBase.Value < Minimum Or MyBase.Value > Maximum Then
            m_TextColor = Color.Red
        Else
            m_TextColor = SystemColors.WindowText
        End If
        ' m_TextColor is also the color that ValueEditing restores when editing ends.
        If ForeColor <> m_TextColor Then ForeColor = m_TextColor
    End Sub

    Public Shadows Property Value() As Decimal
        Get
            ' Reading Value makes the current value the new baseline and clears the manual change
            ' flag, so HasChanges is false right after a read.
            m_hasChanges = False
            m_InitialValue = MyBase.Value
            CheckHasChanges()
            Return MyBase.Value
        End Get
        Set(ByVal newValue As Decimal)
            m_CallCount += 1
            m_hasChanges = False
            m_InitialValue = newValue
            ' The flag is set only around the base assignment, so OnValueChanged raises no event
            ' for this programmatic change.
            m_ProgValueChange = True
            MyBase.Value = newValue
            m_ProgValueChange = False
            CheckHasChanges()
        End Set
    End Property

    Public Shadows Property Minimum() As Decimal
        Get
            Return m_Minimum
        End Get
        Set(ByVal newValue As Decimal)
            m_Minimum = newValue
            SetIncrement()
            If m_CheckLimits Then UpdateLimitColor()
        End Set
    End Property

    Public Shadows Property Maximum() As Decimal
        Get
            Return m_Maximum
        End Get
        Set(ByVal newValue As Decimal)
            m_Maximum = newValue
            SetIncrement()
            If m_CheckLimits Then UpdateLimitColor()
        End Set
    End Property

    Public Shadows Property DecimalPlaces() As Integer
        Get
            Return MyBase.DecimalPlaces
        End Get
        Set(ByVal newValue As Integer)
            SetIncrement()
            MyBase.DecimalPlaces = newValue
        End Set
    End Property

    Public Shadows Property Increment() As Decimal
        Get
            Return MyBase.Increment
        End Get
        Set(ByVal newValue As Decimal)
            ' With AutoIncrement on, the given value is ignored and the step is recomputed from
            ' the limits.
            If m_AutoIncrement Then
                SetIncrement()
            Else
                MyBase.Increment = newValue
            End If
        End Set
    End Property

    <System.ComponentModel.Category("Data")> <System.ComponentModel.DefaultValue(False)> _
    Public Property AutoIncrement() As Boolean
        Get
            Return m_AutoIncrement
        End Get
        Set(ByVal newValue As Boolean)
            m_AutoIncrement = newValue
            SetIncrement()
        End Set
    End Property

    <System.ComponentModel.Category("Data")> <System.ComponentModel.DefaultValue(False)> _
    Public Property HasChanges() As Boolean
        Get
            ' True when the value differs from the baseline or when the flag was set by hand.
            Return m_InitialValue <> MyBase.Value Or m_hasChanges
        End Get
        Set(ByVal newValue As Boolean)
            m_hasChanges = newValue
            CheckHasChanges()
        End Set
    End Property

    <System.ComponentModel.Category("Data")> <System.ComponentModel.DefaultValue(False)> _
    Public Property HasChangesColoring() As Boolean
        Get
            Return m_hasChangesColoring
        End Get
        Set(ByVal newValue As Boolean)
            m_hasChangesColoring = newValue
        End Set
    End Property

    <System.ComponentModel.Category("Data")> <System.ComponentModel.DefaultValue(True)> _
    Public Property AutoDecimalPlaces() As Boolean
        Get
            Return m_AutoDecimalPlaces
        End Get
        Set(ByVal newValue As Boolean)
            m_AutoDecimalPlaces = newValue
            SetIncrement()
        End Set
    End Property

    Private Sub CheckHasChanges()
        If m_hasChangesColoring Then
            If HasChanges Then
                ' The original background is saved only the first time highlighting is applied and
                ' is restored when there are no changes. Nothing happens while HasChangesColoring
                ' is off.
                If m_backColor = Color.Empty Then m_backColor = Me.BackColor
                Me.BackColor = Color.Yellow
            ElseIf m_backColor <> Color.Empty Then
                Me.BackColor = m_backColor
            End If
        End If
    End Sub

    Private Sub SetIncrement()
        If m_AutoIncrement = True Then
            ' One hundredth of the range is rounded to a step: 0 to 250 gives 2.5 and a step of 1,
            ' and a range of 1,000,000 gives 10000 and a step of 1000. Each assigned step fails
            ' all later tests, so the chain assigns only once. A Maximum below Minimum gives a
            ' negative result and a step of 0.01.
            Dim dCalc As Decimal = (m_Maximum - m_Minimum) / 100
            If dCalc < 0.05 Then dCalc = 0.01
            If dCalc < 0.5 And dCalc >= 0.05 Then dCalc = 0.1
            If dCalc < 5 And dCalc >= 0.5 Then dCalc = 1
            If dCalc < 50 And dCalc >= 5 Then dCalc = 10
            If dCalc < 500 And dCalc >= 50 Then dCalc = 100
            If dCalc < 5000 And dCalc >= 500 Then dCalc = 1000
            If dCalc >= 5000 Then dCalc = 1000
            MyBase.Increment = dCalc
        End If
    End Sub


    Private Property ValueEditing() As Boolean
        Get
            Return m_ValueEditing
        End Get
        Set(ByVal newValue As Boolean)
            m_CallCount += 1
            ' ForeColor changes only on transitions, so repeated keystrokes do not reset it.
            If newValue <> m_ValueEditing Then
                m_ValueEditing = newValue
                If m_ValueEditing Then
                    Me.ForeColor = SystemColors.GrayText
                Else
                    Me.ForeColor = m_TextColor
                End If
            End If
        End Set
    End Property

    Private Property ValueCommitted() As Decimal
        Get
            Return m_ValueCommitted
        End Get
        Set(ByVal newValue As Decimal)
            m_CallCount += 1
            m_ValueCommitted = newValue
        End Set
    End Property

    Private Property TextCommitted() As String
        Get
            Return m_TextCommitted
        End Get
        Set(ByVal newText As String)
            m_CallCount += 1
            m_TextCommitted = newText
        End Set
    End Property

End Class
