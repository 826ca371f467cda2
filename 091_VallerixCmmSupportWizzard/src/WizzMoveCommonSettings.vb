' Keeps four numeric up-down controls in step with the StartDelay, HalfWayDelay, EndDelay and
' Recurrences entries of ServiceSettings.Default, so every open panel shows the same values. A
' control change goes to a property setter, which writes the setting and raises ValuesChanged only
' if the value differs. The Shared handler then reloads every other registered panel. Panels join
' the Shared list when constructed and leave it when disposed.
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Driver.Devices

Public Class WizzMoveCommonSettings
    Private Shared objects As List(Of WizzMoveCommonSettings) = New List(Of WizzMoveCommonSettings)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LoadValues()

        ' These handlers are attached only after the first LoadValues, so filling the controls
        ' during construction does not write the settings back.
        AddHandler Me.nupStartDelay.ValueChanged, AddressOf nupStartDelay_ValueChanged
        AddHandler Me.nupHalfwayDelay.ValueChanged, AddressOf nupHalfwayDelay_ValueChanged
        AddHandler Me.nupEndDelay.ValueChanged, AddressOf nupEndDelay_ValueChanged
        AddHandler Me.nupRecurrences.ValueChanged, AddressOf nupRecurrences_ValueChanged

        ' The list is Shared, so a change in any open panel reaches all panels not yet disposed.
        objects.Add(Me)
        AddHandler Me.ValuesChanged, AddressOf WizzMoveCommonSettings_ValuesChanged
        AddHandler Me.Disposed, AddressOf WizzMoveCommonSettings_Disposed
    End Sub

    ''' <summary>
    ''' Leaving the list keeps a later LoadValues from writing into the controls of a disposed
    ''' panel.
    ''' </summary>
    Private Sub WizzMoveCommonSettings_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        RemoveHandler Me.ValuesChanged, AddressOf WizzMoveCommonSettings_ValuesChanged
        objects.Remove(Me)
    End Sub

    ''' <summary>
    ''' The sender is skipped because its controls already hold the new value, which is where the
    ''' change began.
    ''' </summary>
    Private Shared Sub WizzMoveCommonSettings_ValuesChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each instance As WizzMoveCommonSettings In objects
            If sender IsNot instance Then
                instance.LoadValues()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Once the handlers are attached, each assignment here re-enters the matching setter through
    ''' the control's ValueChanged event.
    ''' </summary>
    Private Sub LoadValues()

        Me.nupStartDelay.Value = Me.StartDelay
        Me.nupHalfwayDelay.Value = Me.HalfWayDelay
        Me.nupEndDelay.Value = Me.EndDelay
        Me.nupRecurrences.Value = Me.Recurrences
    End Sub

    Public Event ValuesChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Property StartDelay() As Double
        Get
            Return ServiceSettings.Default.StartDelay
        End Get
        Set(ByVal value As Double)
            ' This check ends the echo. When LoadValues pushes a value into another panel's
            ' control, that panel's setter sees an equal setting and raises nothing, so the update
            ' does not loop between panels.
            If Not ServiceSettings.Default.StartDelay = value Then
                ServiceSettings.Default.StartDelay = value
                RaiseEvent ValuesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property HalfWayDelay() As Double
        Get
            Return ServiceSettings.Default.HalfWayDelay
        End Get
        Set(ByVal value As Double)
            If Not ServiceSettings.Default.HalfWayDelay = value Then
                ServiceSettings.Default.HalfWayDelay = value
                RaiseEvent ValuesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property EndDelay() As Double
        Get
            Return ServiceSettings.Default.EndDelay
        End Get
        Set(ByVal value As Double)
            If Not ServiceSettings.Default.EndDelay = value Then
                ServiceSettings.Default.EndDelay = value
                RaiseEvent ValuesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Recurrences() As Integer
        Get
            Return ServiceSettings.Default.Recurrences
        End Get
        Set(ByVal value As Integer)
            If Not ServiceSettings.Default.Recurrences = value Then
                ServiceSettings.Default.Recurrences = value
                RaiseEvent ValuesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Private Sub nupStartDelay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.StartDelay = Me.nupStartDelay.Value
    End Sub

    Private Sub nupHalfwayDelay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.HalfWayDelay = Me.nupHalfwayDelay.Value
    End Sub

    Private Sub nupEndDelay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.EndDelay = Me.nupEndDelay.Value
    End Sub

    Private Sub nupRecurrences_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The control's value is converted to Integer when it is assigned to Recurrences.
        Me.Recurrences = Me.nupRecurrences.Value
    End Sub

End Class
