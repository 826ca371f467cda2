' Keeps the motors of a CMM in a dictionary keyed by their CmcMotors value and serves them through
' IMotors. Add also records the highest key added, and MaxNumber reports it.
Option Strict On

''' <summary>
''' Physical Motor inside a CMM
''' </summary>
Public Class Motors
    Inherits Dictionary(Of CmcMotors, Motor)
    Implements [Interface].v400.IMotors

    Private _maxn As Integer
    ''' <summary>
    ''' Motor-Inbstanz, welche einen Motor hält
    ''' </summary>
    ''' <value>CMC.MOTORS enumeration</value>
    ''' <returns>Instance of motor</returns>
    Default Public Overloads ReadOnly Property Item(ByVal motor As CmcMotors) As Motor Implements [Interface].v400.IMotors.Item
        Get
            ' A missing key makes the base lookup throw. The exception is swallowed, so callers
            ' get Nothing instead.
            Try
                Return MyBase.Item(motor)
            Catch ex As Exception
            End Try
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements [Interface].v400.IMotors.Count
        Get
            Return MyBase.Count
        End Get
    End Property
    Public Overloads Sub Add(ByVal key As CmcMotors, ByVal value As Motor)
        ' _maxn starts at 0 and only grows, so negative keys leave it unchanged and removing
        ' entries never lowers it.
        If _maxn < key Then
            _maxn = key
        End If
        MyBase.Add(key, value)
    End Sub
    Public ReadOnly Property MaxNumber As Integer Implements [Interface].v400.IMotors.MaxNumber
        Get
            Return _maxn
        End Get
    End Property
End Class
