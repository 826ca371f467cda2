''' <summary>
''' Event argument types that each carry one value fixed at construction. DataItemSet raises them
''' from its property setters for time, sample count, rollover flag, plot type and start or stop
''' conditions.
''' </summary>
Public Class TimeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' DataItemSet also sends sample-rate changes in this type, so Time may hold a rate rather than
    ''' a duration.
    ''' </summary>
    Private _time As Double

    Public Sub New(time As Double)
        _time = time
    End Sub

    Public ReadOnly Property Time As Double
        Get
            Return _time
        End Get
    End Property
End Class

Public Class SamplesEventArgs
    Inherits EventArgs

    Private _samples As Integer

    Public Sub New(samples As Integer)
        _samples = samples
    End Sub

    Public ReadOnly Property Samples As Integer
        Get
            Return _samples
        End Get
    End Property
End Class

Public Class BooleanEventArgs
    Inherits EventArgs

    Private _value As Boolean

    Public Sub New(value As Boolean)
        _value = value
    End Sub

    Public ReadOnly Property Value As Boolean
        Get
            Return _value
        End Get
    End Property
End Class


Public Class PlotTypeEventArgs
    Inherits EventArgs

    Private _plotType As PlotTypes

    Public Sub New(plottype As PlotTypes)
        _plotType = plottype
    End Sub

    Public ReadOnly Property PlotType As PlotTypes
        Get
            Return _plotType
        End Get
    End Property
End Class
Public Class TextEventArgs
    Inherits EventArgs

    Private _text As String

    ''' <summary>
    ''' Text may be Nothing when a condition is cleared, since the setters pass their stored value
    ''' through unchanged.
    ''' </summary>
    Public Sub New(text As String)
        _text = text
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return _text
        End Get
    End Property
End Class
