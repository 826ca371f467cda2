''' <summary>
''' Wizard page for an 8-input/8-output I/O setup that needs no motor selection. Its visibility
''' comes from the controller variable table and, in one case, from the live controller. Load sets
''' one flag field and Unload clears both.
''' </summary>
Public Class WizzardIo8In8Out

    Inherits WizzContent
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_8_IN_8_OUT_IO
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Dim Timer1 As Boolean
    Dim Timer2 As Boolean
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "8 In / 8 Out"
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()
    End Sub
    Dim res As String

    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        Dim VarName As String = "P1020"
        Dim VarName2 As String = "P360"
        If (variables.ContainsKey(VarName)) Then
            ' The string values are compared numerically. The page shows when P1020 is 3 and P360
            ' exists and is nonzero. A missing P360 keeps it hidden.
            If variables(VarName) = 3 Then
                If variables.ContainsKey(VarName2) Then
                    If variables(VarName2) <> 0 Then Return True
                End If
            ElseIf variables(VarName) = 4 AndAlso TalkCmc.Controller.CpuType >= 3 AndAlso TalkCmc.Controller.SendQuery("P1201") = 1 Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Overrides Sub Unload(ByVal closing As Boolean)
        ' Both flags are cleared whatever the closing argument is.
        Timer1 = False
        Timer2 = False
    End Sub

    Public Overrides Sub Load()
        Timer1 = True
    End Sub
End Class
