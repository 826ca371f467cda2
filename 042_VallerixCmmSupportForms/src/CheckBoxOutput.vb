''' <summary>
''' A check box (often shown as a button) for one controller output: ValueOutput is the output
''' state (0 or 1), which Checked shows; ValueInput is the read-back state, shown green when set.
''' The inverted-logic flags swap what 0 and 1 mean for each.
''' </summary>
Public Class CheckBoxOutput
    Inherits System.Windows.Forms.CheckBox

    Private m_ValueInput As Short
    Private m_InvertedLogicInput As Boolean
    Private m_InvertedLogicOutput As Boolean
    Private m_BackColor As Color = SystemColors.Control

    Public Property ValueOutput() As Short
        Get
            Return CShort(If(Checked Xor m_InvertedLogicOutput, 1, 0))
        End Get
        Set(ByVal value As Short)
            Checked = (value <> 0) Xor m_InvertedLogicOutput
        End Set
    End Property

    Public Property ValueInput() As Short
        Get
            Return m_ValueInput
        End Get
        Set(ByVal value As Short)
            m_ValueInput = value
            MyBase.BackColor = If((value <> 0) Xor m_InvertedLogicInput, Color.LightGreen, m_BackColor)
        End Set
    End Property

    Public Property InvertedLogicInput() As Boolean
        Get
            Return m_InvertedLogicInput
        End Get
        Set(ByVal value As Boolean)
            m_InvertedLogicInput = value
            ValueInput = m_ValueInput
        End Set
    End Property

    Public Property InvertedLogicOutput() As Boolean
        Get
            Return m_InvertedLogicOutput
        End Get
        Set(ByVal value As Boolean)
            Dim v As Short = ValueOutput
            m_InvertedLogicOutput = value
            ValueOutput = v
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
            ValueInput = m_ValueInput
        End Set
    End Property
End Class

''' <summary>
''' The check box that sets an I/O item's inverted logic.
''' </summary>
Public Class CheckBoxInvert
    Inherits CheckBoxOutput
End Class

''' <summary>
''' A button that shows the state of one input (Value 0 or 1, green when active; InvertedLogic swaps
''' the two).
''' </summary>
Public Class ButtonOutput
    Inherits System.Windows.Forms.Button

    Private m_Value As Short
    Private m_InvertedLogic As Boolean
    Private m_BackColor As Color = SystemColors.Control

    Public Property Value() As Short
        Get
            Return m_Value
        End Get
        Set(ByVal value As Short)
            m_Value = value
            MyBase.BackColor = If((value <> 0) Xor m_InvertedLogic, Color.LightGreen, m_BackColor)
        End Set
    End Property

    Public Property InvertedLogic() As Boolean
        Get
            Return m_InvertedLogic
        End Get
        Set(ByVal value As Boolean)
            m_InvertedLogic = value
            Me.Value = m_Value
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
            Me.Value = m_Value
        End Set
    End Property
End Class

''' <summary>
''' A bar gauge: Value from -100 to 100 fills the control from the bottom in Color, in proportion to
''' its size.
''' </summary>
Public Class Colorful
    Inherits System.Windows.Forms.Panel

    Private m_Value As Double
    Private m_Color As Color = Color.Yellow

    Public Sub New()
        DoubleBuffered = True
    End Sub

    Public Property Value() As Double
        Get
            Return m_Value
        End Get
        Set(ByVal value As Double)
            m_Value = value
            Invalidate()
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            m_Color = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim h As Integer = CInt(ClientSize.Height * System.Math.Min(System.Math.Abs(m_Value), 100) / 100)
        Using b As New SolidBrush(m_Color)
            e.Graphics.FillRectangle(b, 0, ClientSize.Height - h, ClientSize.Width, h)
        End Using
    End Sub
End Class
