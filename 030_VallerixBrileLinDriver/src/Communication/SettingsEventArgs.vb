Namespace Communication

    ''' <summary>
    ''' Carries the text form of the settings a link was opened with.
    ''' </summary>
    Public Class SettingsEventArgs
        Inherits EventArgs

        Private _settings As String

        Public Sub New(ByVal settings As String)
            _settings = settings
        End Sub

        Public ReadOnly Property Settings As String
            Get
                Return _settings
            End Get
        End Property

    End Class
End Namespace
