''' <summary>
''' Event data naming a file path to download, with a Cancel flag a handler can set. The
''' parameterless constructor leaves Path as Nothing and Cancel as False.
''' </summary>
Public Class DownloadFileEventArgs
    Inherits EventArgs

    Private mCancel As Boolean
    Private mPath As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal path As String)
        mPath = path
    End Sub

    Public Property Cancel() As Boolean
        Get
            Return mCancel
        End Get
        Set(ByVal value As Boolean)
            mCancel = value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal value As String)
            mPath = value
        End Set
    End Property
End Class
