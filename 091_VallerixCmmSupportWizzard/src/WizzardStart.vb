' Provides the wizard's opening page, which reports a fixed key and the title "Start" and needs no
' axis choice. On load it fills the description label with four paragraphs of introductory text.
Imports System.Windows.Forms
Imports Vallerix.Cmm.Driver.Devices

Public Class WizzardStart
    Inherits WizzContent

    ''' <summary>
    ''' Shared, so the key can be read without an instance. Key returns this same value.
    ''' </summary>
    Public Shared ClassKey As Wizzard.WizzardKeys = Wizzard.WizzardKeys.WIZZKEY_START


#Region "Base"

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Start"
        End Get
    End Property

#End Region
#Region "Control"

    ' Load here is the page's IWizzardContent.Load, which hides the control's Load event.
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The base OnLoad runs first, so any Load event handlers fire before the label text is
        ' set.
        WizzardStart_Load(Me, e)
    End Sub

    Private Sub WizzardStart_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strDesc As String

        ' Each paragraph ends with two CR-LF pairs. This leaves a blank line between paragraphs
        ' and one after the last.
        strDesc = "This Wizzard will guide you step by step through the installation of the controller." & vbCrLf & vbCrLf
        strDesc = strDesc + "We recommend to follow the steps in the order they appear, but you can also overleap steps if you are interested in a specific test." & vbCrLf & vbCrLf
        strDesc = strDesc + "On some windows there is the possibility to change the current axis. Use this to configure all the installed axes." & vbCrLf & vbCrLf
        strDesc = strDesc + "You can also call different steps of the Wizzard in the Controller Settings menu." & vbCrLf & vbCrLf

        lblDesc.Text = strDesc
    End Sub

#End Region


End Class
