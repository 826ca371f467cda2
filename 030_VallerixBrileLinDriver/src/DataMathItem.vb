' Builds a plot series from one or two other data items of the same set. It can do element-wise
' arithmetic with a second item or a constant, a numeric derivative, a constant line, a plain
' copy, or an FFT or power spectrum. Calculate runs the base calculation and then ProcessData.
' ProcessData reads the DataMathSource registered under this item's Name, resolves and caches the
' operands through SetF, and builds a new point list under a lock. The operands' series are read
' as they are stored at that moment, and the result replaces this item's series for the plot.
Imports System.Drawing
Imports Vallerix.Cmm.Client
Imports Vallerix.Diagnostics
Imports Vallerix.Math
Imports Vallerix.Collections

Public Class DataMathItem
    Inherits DataBaseItem

    ''' <summary>
    ''' Operand items resolved by SetF and kept between calculations. _f2 stays Nothing while F2name
    ''' is empty, which selects the constant form below.
    ''' </summary>
    Private _f1 As IDataItem
    Private _f2 As IDataItem
    ''' <summary>
    ''' Serialises operand resolution and point building, so two calculations of this item never
    ''' resolve _f1 and _f2 at once.
    ''' </summary>
    Private _f1_lock As Object = New Object

    Public Sub New()
    End Sub
    Public Sub New(ByVal set_name As String, ByVal source_name As String, ByVal sort_index As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As Color)
        MyBase.New(set_name, source_name, sort_index, visible, hide, color)
    End Sub
    Protected Overrides Sub OnChange_Key(ByVal name As String)

    End Sub
    ''' <summary>
    ''' Range, when given, is an X window {low, high}. It is applied here rather than in the base
    ''' call, which gets Nothing and whose result is ignored. Returns False only when an operand
    ''' cannot be resolved.
    ''' </summary>
    Public Overrides Function Calculate(ByVal plot_name As String, Optional ByVal range() As Double = Nothing) As Boolean
        MyBase.Calculate(plot_name, Nothing)
        Return ProcessData(plot_name, range)
    End Function
    ''' <summary>
    ''' Resolves one operand name to an item of this item's set and stores it in f by reference. A
    ''' cached f whose Key equals the name is kept. An empty or Nothing name leaves f unchanged and
    ''' succeeds. A missing set or item shows a message box, traces an error with id baseId + 13 and
    ''' returns False, so ProcessData stops before building points.
    ''' </summary>
    Private Function SetF(ByRef f As IDataItem, ByVal f_name As String) As Boolean
        Dim mySource As Driver.DataMathSource

        mySource = Source
        If Not f Is Nothing AndAlso f.Key = f_name Then
            Return True
        End If

        If Not f_name Is Nothing And Not f_name = "" Then
            If DataItemSet.DataItemSets.ContainsKey(_set_name) Then
                Dim myset As Driver.DataItemSet = DataItemSet.DataItemSets.Item(_set_name)
                Dim data_key As String = GetKey(_set_name, f_name)
                If DataItems.ContainsKey(data_key) Then
                    f = DataItems.Item(data_key)
                Else 'if you get this error, make sure that the item exists. If it does not you have to create it.
                    MsgBox(Key & " depends on " & data_key & " and does not exist. Data can not be calculated", MsgBoxStyle.Exclamation, Controller.source)
                    Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 13, Key & " depends on " & data_key & " and does not exist. Data can not be calculated")
                    Return False
                End If
            Else 'if you get this error, make sure that the item set exists. If it does not you have to create it.
                MsgBox("The items set '" & _set_name & "' for item '" & Key & "' does not exist. Data can not be calculated", MsgBoxStyle.Exclamation, Controller.source)
                Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 13, "The items set '" & _set_name & "' for item '" & Key & "' does not exist. Data can not be calculated")
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies into fc, after clearing it, the points of f whose X lies in range(0)..range(1), both
    ''' ends included. Example: range {2, 5} with X values 1, 2, 5, 6 keeps the points at 2 and 5.
    ''' </summary>
    Private Function Filter(ByVal f As Collections.ObservableCollection(Of PointF), ByVal range() As Double, ByRef fc As Collections.ObservableCollection(Of PointF))
        Dim i As Integer

        fc.Clear()
        If f.Count > 0 Then
            For i = 0 To f.Count - 1
                If range(0) <= f(i).X And f(i).X <= range(1) Then
                    fc.Add(f(i))
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Offset and Factor are applied only in the element-wise branch, so FFT and PSD results are
    ''' stored unscaled.
    ''' </summary>
    Private Function ProcessData(ByVal plot_name As String, Optional ByVal range() As Double = Nothing) As Boolean
        Dim i As Integer
        Dim y1end As Double, y2end As Double, cal As Double, x As Double, x2 As Double
        Dim dataPoints As New Collections.ObservableCollection(Of PointF), f2DataPoints As New Collections.ObservableCollection(Of PointF)
        Dim mySource As Driver.DataMathSource
        Dim nextPoint As PointF
        Dim first As Boolean = False
        Dim success As Boolean
        Dim valid As Boolean = False

        mySource = Source

        SyncLock _f1_lock
            If Not SetF(_f1, mySource.F1name) Then Return False
            If Not SetF(_f2, mySource.F2name) Then Return False

            Dim f1points As New Collections.ObservableCollection(Of PointF), f2points As New Collections.ObservableCollection(Of PointF)

            ' With a range, the operands are filtered copies; without one, they are the operands'
            ' own collections. The element-wise branch reads _f1.Item(plot_name) directly, so the
            ' range affects only FFT and PSD.
            If Not range Is Nothing Then
                If Not _f1 Is Nothing Then Filter(_f1.Item(plot_name), range, f1points)
                If Not _f2 Is Nothing Then Filter(_f2.Item(plot_name), range, f2points)
            Else
                If Not _f1 Is Nothing Then f1points = _f1.Item(plot_name)
                If Not _f2 Is Nothing Then f2points = _f2.Item(plot_name)
            End If

            ' f2's spectrum is subtracted bin by bin only when it has at least as many bins as
            ' f1's; otherwise f1's spectrum stays as it is.
            If mySource.Operation = DataMathOperations.FFT Then
                If Not f1points Is Nothing Then DoFFT(f1points, dataPoints)
                If Not f2points Is Nothing Then
                    DoFFT(f2points, f2DataPoints)
                    If f2DataPoints.Count > 0 And f2DataPoints.Count >= dataPoints.Count Then
                        For i = 0 To dataPoints.Count - 1
                            dataPoints(i) = New PointF(dataPoints(i).X, dataPoints(i).Y - f2DataPoints(i).Y)
                        Next
                    End If
                End If
            ElseIf mySource.Operation = DataMathOperations.PSD Then
                ' Same pattern as FFT with power values, and the subtraction also needs f1's
                ' spectrum to be non-empty.
                If Not _f1 Is Nothing Then DoPSD(f1points, dataPoints)
                If Not _f2 Is Nothing Then
                    DoPSD(f2points, f2DataPoints)
                    If dataPoints.Count > 0 And f2DataPoints.Count > 0 And f2DataPoints.Count >= dataPoints.Count Then
                        For i = 0 To dataPoints.Count - 1
                            dataPoints(i) = New PointF(dataPoints(i).X, dataPoints(i).Y - f2DataPoints(i).Y)
                        Next
                    End If
                End If
            Else
                ' One output point per f1 point, at the same X. The counter i pairs f2 with f1 by
                ' position, not by X value.
                If Not _f1 Is Nothing Then
                    For Each nextPoint In _f1.Item(plot_name)
                        y1end = nextPoint.Y
                        x = nextPoint.X
                        Try
                            Select Case mySource.Operation
                                Case Driver.DataMathOperations.Addition, Driver.DataMathOperations.Multiplication, Driver.DataMathOperations.Subtraction, Driver.DataMathOperations.Division, Driver.DataMathOperations.Exponentiation
                                    If _f2 Is Nothing Then
                                        ' Inverted puts the constant first. Example: with
                                        ' Subtraction, C = 10 and y1 = 3, inverted gives 7 and
                                        ' otherwise gives -7.
                                        If mySource.Inverted Then
                                            cal = DoOperation(mySource.Operation, mySource.C, y1end)
                                        Else
                                            cal = DoOperation(mySource.Operation, y1end, mySource.C)
                                        End If
                                        valid = True
                                    ElseIf _f2.Item(plot_name).Count > i Then
                                        nextPoint = _f2.Item(plot_name).Item(i)
                                        y2end = nextPoint.Y
                                        If mySource.Inverted Then
                                            cal = DoOperation(mySource.Operation, y2end, y1end)
                                        Else
                                            cal = DoOperation(mySource.Operation, y1end, y2end)
                                        End If
                                        valid = True
                                    End If

                                Case Driver.DataMathOperations.Differentiation 'not allowed to use SetF in local Differentiation function
                                    ' The flag named first turns True once the first point is
                                    ' stored. Each later point gets the slope back to the previous
                                    ' point. Example: (0,0), (1,2), (3,8) yield (1,2) and (3,3),
                                    ' one point fewer than the input.
                                    If first Then
                                        cal = DoCalculation(mySource.Operation, nextPoint.X, y1end, x2, y2end)
                                        x2 = nextPoint.X
                                        y2end = y1end
                                        valid = True
                                    Else
                                        x2 = nextPoint.X
                                        y2end = y1end
                                        first = True
                                    End If
                                ' f1 still supplies the X values of the constant line.
                                Case Driver.DataMathOperations.Constant
                                    cal = mySource.C
                                    valid = True
                                Case Else
                                    cal = y1end
                                    valid = True
                            End Select
                        Catch ex As Exception
                            ' The wrapped exception is traced with id baseId + 12 and rethrown,
                            ' which leaves the lock and keeps the stored series unchanged.
                            Dim myEx As New Exception("Correlation error in math operation between 2 functions. X values do not match and interpolation is not available." + vbCrLf + _
                                                   "See inner exception for details:" + vbCrLf, ex)
                            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 12, myEx)
                            Throw myEx
                        End Try
                        If (valid) Then
                            ' Example: cal = 7, Offset = 1, Factor = 2 gives (7 + 1) * 2 = 16.
                            cal = (cal + mySource.Offset) * mySource.Factor
                            dataPoints.Add(New PointF(x, cal))
                        End If
                        i = i + 1
                    Next
                End If
            End If
        End SyncLock
        Me.Item(plot_name) = dataPoints
        success = True
        Return success
    End Function
    ''' <summary>
    ''' Computes y1 op y2. Double division by zero gives Infinity or NaN rather than an exception,
    ''' and any other operation returns y1.
    ''' </summary>
    Private Function DoOperation(ByVal operation As DataMathOperations, ByVal y1 As Double, ByVal y2 As Double) As Double
        Select Case operation
            Case DataMathOperations.Addition
                Return y1 + y2
            Case DataMathOperations.Multiplication
                Return y1 * y2
            Case DataMathOperations.Subtraction
                Return y1 - y2
            Case DataMathOperations.Division
                Return y1 / y2
            Case DataMathOperations.Exponentiation
                Return y1 ^ y2
            Case Else
                Return y1
        End Select
    End Function
    ''' <summary>
    ''' Computes the slope between two points. Equal X values give Infinity or NaN, and operations
    ''' other than Differentiation return 0.
    ''' </summary>
    Private Function DoCalculation(ByVal operation As DataMathOperations, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Select Case operation
            Case DataMathOperations.Differentiation
                Return (y1 - y2) / (x1 - x2)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Removes the mean and lays the samples into an array of size newSize from NearestPowerOfTwo.
    ''' Positions past f.Count are zero and samples beyond newSize are unused. After FFT1D the two
    ''' arrays are read as each bin's complex parts. f needs at least two points for the X step.
    ''' </summary>
    Private Sub DoFFT(ByVal f As Collections.ObservableCollection(Of PointF), ByVal data As Collections.ObservableCollection(Of PointF))
        Dim n As Integer
        Dim newSize As Integer

        newSize = FFT.NearestPowerOfTwo(f.Count)
        If newSize > 1 Then
            n = System.Math.Log(newSize, 2)
            Dim avg As Double
            Dim i As Integer
            Dim spectrum As COMPLEX
            Dim df As Single
            Dim timeData(newSize - 1) As Double, freqData(newSize - 1) As Double
            Dim nextPoint As PointF

            avg = 0
            For i = 0 To f.Count - 1
                avg += f(i).Y
            Next
            avg = avg / f.Count
            For i = 0 To newSize - 1
                If i >= f.Count Then
                    nextPoint = New PointF(0, 0)
                Else
                    nextPoint = f(i)
                    nextPoint.Y = nextPoint.Y - avg
                End If
                timeData(i) = nextPoint.Y
            Next
            FFT.FFT1D(1, n, timeData, freqData)
            ' Example: an X step of 2 becomes 0.002 and inverts to 500; with newSize 512 the bin
            ' spacing is about 0.977.
            df = 1 / ((f(1).X - f(0).X) / 1000)
            df = df / newSize
            ' Keeps bins 0 through newSize / 2, which is newSize / 2 + 1 points, with bin i at X =
            ' i * df.
            For i = 0 To newSize \ 2
                spectrum = New COMPLEX(timeData(i), freqData(i))
                data.Add(New PointF(i * df, spectrum.Magnitude))
            Next
        End If
    End Sub
    Private Sub DoPSD(ByVal f As Collections.ObservableCollection(Of PointF), ByVal data As Collections.ObservableCollection(Of PointF))
        Dim n As Integer
        Dim newSize As Integer

        newSize = FFT.NearestPowerOfTwo(f.Count)
        If newSize > 1 Then
            n = System.Math.Log(newSize, 2)
            Dim avg As Double
            Dim i As Integer
            Dim spectrum As COMPLEX
            Dim df As Single
            Dim timeData(newSize - 1) As Double, freqData(newSize - 1) As Double
            Dim nextPoint As PointF

            avg = 0
            For i = 0 To f.Count - 1
                avg += f(i).Y
            Next
            avg = avg / f.Count
            For i = 0 To newSize - 1
                If i >= f.Count Then
                    nextPoint = New PointF(0, 0)
                Else
                    nextPoint = f(i)
                    nextPoint.Y = nextPoint.Y - avg
                End If
                timeData(i) = nextPoint.Y
            Next
            FFT.FFT1D(1, n, timeData, freqData)
            df = 1 / ((f(1).X - f(0).X) / 1000)
            df = df / newSize
            For i = 0 To newSize \ 2
                spectrum = New COMPLEX(timeData(i), freqData(i))
                ' Each bin holds its squared magnitude scaled by 2 / df.
                data.Add(New PointF(i * df, (2 / df) * spectrum.Magnitude * spectrum.Magnitude))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The type test is exact, so a class derived from DataMathSource is rejected. A missing or
    ''' wrong source throws on each read.
    ''' </summary>
    Public Overloads ReadOnly Property Source() As Driver.DataMathSource
        Get
            If Driver.DataBaseSource.DataSources.ContainsKey(Name) Then
                If Driver.DataBaseSource.DataSources.Item(Name).GetType Is GetType(Driver.DataMathSource) Then
                    Return Driver.DataBaseSource.DataSources.Item(Name)
                Else
                    Throw New Exception("DataMathItem '" & Key & "' can not be used out of source '" & Name & "' because it is not of type DataMathSource")
                End If
            Else
                Throw New Exception("DataMathItem '" & Key & "' can not be used out of source '" & Name & "' because it does not exist")
            End If
        End Get
    End Property

End Class
