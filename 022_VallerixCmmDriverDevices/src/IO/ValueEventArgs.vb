Namespace IO
    ''' <summary>
    ''' Eventargument for result
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Class ValueEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Set only in the constructor and exposed read-only, so every handler sees the value the
        ''' event was raised with.
        ''' </summary>
        Private _v As Short
        ''' <summary>
        ''' Constructor 
        ''' </summary>
        ''' <param name="v">value</param>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(ByVal v As Short)
            _v = v
        End Sub

        ''' <summary>
        ''' Access to Value
        ''' </summary>
        ''' <value>Value</value>
        ''' <returns>Value</returns>
        ''' <remarks>
        ''' </remarks>
        Public ReadOnly Property Value() As Short
            Get
                Return _v
            End Get
        End Property
    End Class
End Namespace
