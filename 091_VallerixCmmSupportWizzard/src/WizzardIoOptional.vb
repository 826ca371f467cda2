' A wizard page for optional I/O that needs no motor selection and does nothing when dispatched;
' it is shown only while the P1020 variable is absent or at least 4.
Imports Vallerix.Cmm.Driver.Devices

Public Class WizzardIoOptional
    Inherits WizzContent

    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_OPTIONAL_IO

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return CInt(ClassKey)
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Optional I/O"
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()

    End Sub

    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean

        Dim key As String = "P1020"
        Dim value As String = "4"

        If (variables.ContainsKey(key)) Then
            Dim visible As Boolean
            ' Val reads the leading number, so "4.5" (4.5) shows the page, while "3" or
            ' non-numeric text like "abc" (0) hides it.
            If (Val(variables.Item(key)) >= Val(value)) Then
                visible = True
            Else
                visible = False
            End If
            Return visible
        End If

        ' With no P1020 entry, the page stays visible by default.
        Return True

    End Function

End Class
