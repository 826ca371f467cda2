' Controls one LED channel of the controller. The brightness parameter is "P18" followed by the
' two-digit channel number, and the current limit is "P18" followed by the channel number plus 30.
' Enable is kept only in this object. While disabled, brightness writes are remembered but not
' sent, and enabling sends the remembered value.
Imports Vallerix.Cmm

Public Class LED
    Inherits CmcHelper

    Private n As Integer

    Private _a As Double = 0
    Private _b As Double = 1

    Public Sub New(ByRef cmc As Cmc, ByVal ledNumber As Integer)
        MyBase.New(cmc)
        n = ledNumber
    End Sub

    Private _enable As Boolean = False
    Public Property Enable() As Boolean
        Get
            Return _enable
        End Get
        Set(ByVal value As Boolean)
            ' set desired brightness to 0, if disabling
            _enable = value
            If _enable Then
                ' Channel 5 maps to P1805; disabling writes 0 there but keeps _desBrightness, so
                ' enabling again restores it.
                _controller.SendAssignment("P18" & n.ToString("D2"), _desBrightness)
            Else
                _controller.SendAssignment("P18" & n.ToString("D2"), 0)
            End If
        End Set
    End Property

    Private _maxCurrent As Double = 0
    Public Property maxCurrent() As Double
        Get
            ' get current value from machine and store it
            _maxCurrent = _controller.SendQuery("P18" & (30 + n).ToString("D2"))
            Return _maxCurrent
        End Get
        Set(ByVal value As Double)
			_controller.SendAssignment("P18" & (30 + n).ToString("D2"), value)
            _maxCurrent = value
        End Set
    End Property

    Private _desBrightness As Double = 0
    Public Property desBrightness() As Double
        Get
            ' get current value from machine and store it
            If _enable Then
                ' While disabled the controller holds 0, so the stored value is returned instead
                ' of querying.
                _desBrightness = _controller.SendQuery("P18" & n.ToString("D2"))
            End If
            Return _desBrightness
        End Get
        Set(ByVal value As Double)
            ' set new value to machine and store it
            If _enable Then
                _controller.SendAssignment("P18" & n.ToString("D2"), value)
            End If
            _desBrightness = value
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return ToString()
        End Get
    End Property

    Private Overloads Function ToString() As String
        Return "LED Channel " & n.ToString("D2")
    End Function

    Public ReadOnly Property Key() As Integer
        Get
            Return (n)
        End Get
    End Property

End Class
