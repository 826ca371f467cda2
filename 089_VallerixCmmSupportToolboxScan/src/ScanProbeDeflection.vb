' A WinForms control that shows a deflection value as four-decimal text and as a bar filled
' relative to a settable maximum.
Imports System.Windows.Forms

Public Class ScanProbeDeflection

#Region " Field "

    Dim _deflection As Double
    Dim _deflectionMax As Double = 3

#End Region

#Region " Ctor "

    Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region " Property "

    Public Property DeflectionMax() As Double
        Get
            Return _deflectionMax / 1.2
        End Get
        Set(ByVal value As Double)
            ' A non-positive maximum falls back to 1, which keeps the stored value above zero for
            ' the division in the Deflection setter.
            If value <= 0 Then value = 1
            ' Stored with a 20% margin, and the getter removes it: setting 2.5 stores 3 and reads
            ' back 2.5.
            _deflectionMax = value * 1.2
        End Set
    End Property

    Public Property Deflection() As Double
        Get
            Return _deflection
        End Get
        Set(ByVal value As Double)
            _deflection = System.Math.Max(value, 0)

            lDeflection.Text = String.Format("{0:F4}", _deflection)

            ' Scaled against the stored margin-inflated maximum: deflection 1.5 with DeflectionMax
            ' 2.5 (stored 3) gives 50.
            Dim p As Integer = CInt(_deflection * 100 / _deflectionMax)
            ' Deflection beyond the stored maximum is capped at 100.
            p = System.Math.Min(p, 100)
            pbDeflection.Value = p
        End Set
    End Property

#End Region

End Class
