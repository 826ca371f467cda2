''' <summary>
''' Parses a hexadecimal status word and exposes one flag from it. The original text is kept so that
''' ToString returns it unchanged.
''' </summary>
Public Class GlobalStatusRegister

    Private _rhex As String

    Private _rxbit19 As Boolean

    Sub New(ByVal rhex As String)
        _rhex = rhex
        Me.Parse()
    End Sub

    Private Sub Parse()
        Dim l As Long = Convert.ToUInt64(Me._rhex, 16)

        ' &H80000000000 is 2^43. For the input "080000000000", the And keeps that bit and the flag
        ' becomes True.
        Me._rxbit19 = (l And &H80000000000) = &H80000000000
    End Sub

    ReadOnly Property DataGatheringFunctionOn() As Boolean
        Get
            Return _rxbit19
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _rhex
    End Function

End Class
