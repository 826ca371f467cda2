' Holds what a DataMathItem reads at each calculation: the operation, operand names, constant C
' and operand order, with offset, factor and units passed to the base source. The constructors
' pick the form, and the properties can change it later.
Imports Vallerix.Cmm.Client
Imports Vallerix.Math
Imports Vallerix.Collections
Imports Vallerix.Diagnostics

Public Class DataMathSource
    Inherits DataBaseSource

    Private _f1name As String
    Private _f2name As String
    Private _c As Double
    Private _operation As DataMathOperations
    Private _inverted As Boolean

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Constant form, where each output value is C and _f1name stays Nothing.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal c As Double, ByVal offset As Double, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        MyBase.New(name, offset, factor, y_units, x_units)
        _c = c
        _operation = DataMathOperations.Constant
        _inverted = False
    End Sub
    ''' <summary>
    ''' Gives f1 op C; only the parameter order, with C after f1name, separates this from the
    ''' inverted constructor.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal operation As DataMathOperations, ByVal f1name As String, ByVal c As Double, ByVal offset As Double, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        MyBase.New(name, offset, factor, y_units, x_units)
        _f1name = f1name
        _c = c
        _operation = operation
        _inverted = False
    End Sub
    ''' <summary>
    ''' Putting C before f1name selects C op f1. Example: with Division and C = 1, the result is 1 /
    ''' y.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal operation As DataMathOperations, ByVal c As Double, ByVal f1name As String, ByVal offset As Double, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        MyBase.New(name, offset, factor, y_units, x_units)
        _f1name = f1name
        _c = c
        _operation = operation
        _inverted = True
    End Sub
    ''' <summary>
    ''' Gives f1 op f2, with C left at 0 and Inverted at False.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal operation As DataMathOperations, ByVal f1name As String, ByVal f2name As String, ByVal offset As Double, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        MyBase.New(name, offset, factor, y_units, x_units)
        _f1name = f1name
        _f2name = f2name
        _operation = operation
    End Sub
    Protected Overrides Sub OnChange_Name(ByVal name As String)

    End Sub
    Public Property Operation As DataMathOperations
        Get
            Return _operation
        End Get
        Set(ByVal value As DataMathOperations)
            _operation = value
        End Set
    End Property
    Public Property C As Double
        Get
            Return _c
        End Get
        Set(ByVal value As Double)
            _c = value
        End Set
    End Property
    Public Property F1name As String
        Get
            Return _f1name
        End Get
        Set(ByVal value As String)
            _f1name = value
        End Set
    End Property
    Public Property F2name As String
        Get
            Return _f2name
        End Get
        Set(ByVal value As String)
            _f2name = value
        End Set
    End Property
    Public Property Inverted As Boolean
        Get
            Return _inverted
        End Get
        Set(ByVal value As Boolean)
            _inverted = value
        End Set
    End Property
End Class
