Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Wizzard
Imports System.Windows.Forms

Public Class ReportStart
    Inherits RepContent
    ''' <summary>
    ''' Shared, so changing it changes Key for every ReportStart screen at once.
    ''' </summary>
    Public Shared ClassKey As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property IsMotorSelectionNeeded As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary> Number used to determine unique screen </summary>
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    ''' <summary> Name of wizzard screen </summary>
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Start"
        End Get
    End Property

    ''' <summary> Variable names used to show / hide screen </summary>
    Public Overrides Function GetVisibleConditionVariableNames() As String()
        'Return the list of variables
        Return New String() {"P1020"}

    End Function

    ''' <summary>
    ''' Always returns True, so this screen is shown whatever P1020 holds, and the call only picks
    ''' the description. If P1020 is absent, the label keeps its previous text.
    ''' </summary>
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        Dim P1020 As String = "P1020"
        Dim CMC4 As String = "4"

        If variables.ContainsKey(P1020) Then
            Dim Description As String
            ' Only the P1020 values "4" and "5" count as supported hardware.
            If (variables.Item(P1020) = "4") _
                Or (variables.Item(P1020) = "5") Then

                Description = "This application will generate a report with important data for this configuration of controller and machine." & vbCrLf & vbCrLf
                Description &= "The parameters used by the moves can be configured in the report settings window" & vbCrLf & vbCrLf
                Description &= "You can deactivate the automatic option to go step by step through the test." & vbCrLf & vbCrLf
                Description &= "On some windows there is the possibility to change the current axis. Use this to test all the installed axes." & vbCrLf & vbCrLf
                Description &= "At the end you can create a report with the data obtained" & vbCrLf & vbCrLf

                cbAutomatic.Visible = True

            Else
                Description = "This application is not compatible with the configured hardware"
                ' Hiding the checkbox leaves its Checked state in place, and that state still
                ' reaches Automatic when the screen leaves its parent.
                cbAutomatic.Visible = False

            End If

            lblDesc.Text = Description

        End If

        Return True
    End Function

    ''' <summary> The time used to dispatch data </summary>
    Public Overloads Overrides ReadOnly Property Dispatch_Thread_Time() As Integer
        Get
            Return 500
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()
        'Get variables that can be shown/hide the current screen.
        Me.Dispatch_VisibleConditionVariables()
    End Sub

    ''' <summary> Sends the data to show/hide the screen </summary>
    Private Sub Dispatch_VisibleConditionVariables()

        For Each VarKey As String In Me.GetVisibleConditionVariableNames()
            ' Every condition variable is read from the controller on each dispatch tick, and its
            ' current reply is passed on.
            Me.Dispatch_VisibleConditionVariableValueChanged(Me, VarKey, TalkCmc.Controller.Send(VarKey))
        Next

    End Sub


    Private Sub Report_ParentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        'This code block will only get executed (once) at the end of the wizzard

        If Me.Parent Is Nothing Then
            ' The checkbox is read only here, so ticking it while the screen is shown has no
            ' effect until the screen is removed from its parent.
            Automatic = cbAutomatic.Checked
        End If

    End Sub
End Class
