' Derives a series from one or two other series. Each point of a source is combined with a
' constant or with the same-index point of a second source by an arithmetic operation, or it is
' turned into a backward difference against a second series used as the x axis. Every constructor
' subscribes to ValuesChanged on its sources, so ProcessData rebuilds Values whenever a source's
' values are replaced. Each output point is then multiplied by the factor.
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver
Class DataMathItem
    Inherits DataBaseItem


    Private f1 As IDataItem
    Private f2 As IDataItem
    ''' <summary>
    ''' Constant operand, used only when there is no second item.
    ''' </summary>
    Private c As Double
    Private xf As Double
    Private mOperation As DataMathOperations
    Private mCalculation As DataMathCalculations
    ''' <summary>
    ''' When True, the constant is the left operand, giving (c operation item) instead of (item
    ''' operation c).
    ''' </summary>
    Dim mInverted As Boolean

    ''' <summary>
    ''' Init math item with operation to do with another item and a value
    ''' </summary>
    Public Sub New(ByRef controller As Controller, name As String, operation As DataMathOperations, ByRef a As IDataItem, b As Double, factor As Double, units As String, sortIndex As Integer)
        MyBase.New(controller, name, units, sortIndex)
        f1 = a
        c = b
        xf = factor
        mOperation = operation
        mInverted = False
        AddHandler f1.ValuesChanged, AddressOf f_ValuesChanged
    End Sub

    ''' <summary>
    ''' Init math item with operation to do with a value and another item
    ''' </summary>
    Public Sub New(ByRef controller As Controller, name As String, operation As DataMathOperations, b As Double, ByRef a As IDataItem, factor As Double, units As String, sortIndex As Integer)
        MyBase.New(controller, name, units, sortIndex)
        f1 = a
        c = b
        xf = factor
        mOperation = operation
        mInverted = True
        AddHandler f1.ValuesChanged, AddressOf f_ValuesChanged
    End Sub

    ''' <summary>
    ''' Init math item with operation to do with another 2 items
    ''' </summary>
    Public Sub New(ByRef controller As Controller, name As String, operation As DataMathOperations, ByRef a As IDataItem, ByRef b As IDataItem, factor As Double, units As String, sortIndex As Integer)
        MyBase.New(controller, name, units, sortIndex)
        f1 = a
        f2 = b
        xf = factor
        mOperation = operation
        AddHandler f1.ValuesChanged, AddressOf f_ValuesChanged
        AddHandler f2.ValuesChanged, AddressOf f_ValuesChanged
    End Sub

    ''' <summary>
    ''' Init math item with calculation to do with another 2 items
    ''' </summary>
    Public Sub New(ByRef controller As Controller, name As String, calculation As DataMathCalculations, ByRef f As IDataItem, ByRef x As IDataItem, factor As Double, units As String, sortIndex As Integer)
        MyBase.New(controller, name, units, sortIndex)
        f1 = f
        f2 = x
        xf = factor
        mCalculation = calculation
        AddHandler f1.ValuesChanged, AddressOf f_ValuesChanged
        AddHandler f2.ValuesChanged, AddressOf f_ValuesChanged
    End Sub

    Private Sub f_ValuesChanged(sender As Object, e As EventArgs)
        ProcessData()
    End Sub

    Private Sub ProcessData()
        Dim indx As Integer

        Dim ys As New List(Of Double)
        Dim canCalculate As Boolean = False
        Dim computed As Boolean = False
        ' The output follows f1: one point per f1 value, paired with the f2 value at the same
        ' index.
        For Each y As Double In f1.Values
            ' Locals declared in a VB loop body without an initializer keep their value between
            ' iterations, which is what carries the previous point for differentiation.
            Dim x1 As Double
            Dim x2 As Double
            Dim y2 As Double
            Dim y1 As Double
            If f2 IsNot Nothing Then
                Try
                    ' An operation takes precedence over a calculation; with neither, the f1 value
                    ' is copied unchanged.
                    If mOperation <> DataMathOperations.None Then
                        x1 = f2.Values(indx)
                        If mInverted Then
                            y2 = DoOperation(x1, y)
                        Else
                            y2 = DoOperation(y, x1)
                        End If
                        computed = True
                    ElseIf mCalculation <> DataMathCalculations.None Then
                        x1 = f2.Values(indx)
                        ' The first point only seeds the previous x (kept in y1) and the previous
                        ' y (kept in x2) and yields no output, so a derivative has one point fewer
                        ' than f1. E.g. x values 0,1,2 and y values 0,5,15 give (5-0)/(1-0)=5 and
                        ' (15-5)/(2-1)=10.
                        If canCalculate Then
                            y2 = DoCalculation(x1, y, y1, x2)
                            y1 = x1
                            x2 = y
                            computed = True
                        Else
                            y1 = x1
                            x2 = y
                            canCalculate = True
                        End If
                    Else
                        y2 = y
                        computed = True
                    End If
                Catch ex As System.Exception
                    ' An f2 shorter than f1 makes the index lookup fail; any error here is traced
                    ' and rethrown, wrapped as a correlation error.
                    Dim e1 = New Exception("Correlation error in math operation between 2 functions. X values do not match and interpolation is not available." + vbCrLf +
                                            "See inner exception for details:" + vbCrLf, ex)
                    Trace.TraceData(Me.GetType.FullName, Controller.Version, TraceEventType.Error, Controller.BaseId + 12, e1)
                    Throw e1
                End Try


            Else
                If mOperation <> DataMathOperations.None Then
                    If mInverted Then
                        y2 = DoOperation(c, y)
                    Else : y2 = DoOperation(y, c)
                    End If
                    computed = True
                Else
                    y2 = y
                    computed = True
                End If
            End If
            If computed Then
                y2 = y2 * xf
                ys.Add(y2)
            End If
            indx += 1
        Next
        Values = ys
    End Sub

    Private Function DoOperation(y1 As Double, y2 As Double) As Double
        Select Case mOperation
            Case DataMathOperations.Addition
                Return y1 + y2
            Case DataMathOperations.Multiplication
                Return y1 * y2
            Case DataMathOperations.Subtraction
                Return y1 - y2
            Case DataMathOperations.Division
                ' Double division by zero yields infinity or NaN rather than an exception.
                Return y1 / y2
            Case DataMathOperations.Exponentiation
                Return y1 ^ y2
            Case Else
                ' Unknown operations return the first operand unchanged.
                Return y1
        End Select
    End Function

    Private Function DoCalculation(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double

        Select Case mCalculation
            Case DataMathCalculations.Differentiation
                ' Backward difference (current y - previous y) / (current x - previous x); equal x
                ' values give infinity or NaN.
                Return (y1 - y2) / (x1 - x2)
            Case Else
                Return 0
        End Select
    End Function
End Class
End Namespace
