' A UserControl that acts as an on/off indicator by setting the background of its child control
' Vordergrund to one of two colours, chosen by Status. Border passes a border style through to
' that child. The two nested EventArgs classes carry a VB6-compatible mouse button value.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Public Class ucLED
    Inherits System.Windows.Forms.UserControl

    'Ereignisargumente für die Maustasten:
    <System.Runtime.InteropServices.ProgId("MouseUpEventArgs_NET.MouseUpEventArgs")> Public NotInheritable Class MouseUpEventArgs
        Inherits System.EventArgs

        Public Button As Microsoft.VisualBasic.Compatibility.VB6.MouseButtonConstants

        ''' <summary>
        ''' The button is passed ByRef but is only copied into the field.
        ''' </summary>
        Public Sub New(ByRef Button As Microsoft.VisualBasic.Compatibility.VB6.MouseButtonConstants)
            MyBase.New()
            Me.Button = Button
        End Sub

    End Class

    <System.Runtime.InteropServices.ProgId("MouseDownEventArgs_NET.MouseDownEventArgs")> Public NotInheritable Class MouseDownEventArgs
        Inherits System.EventArgs

        Public Button As Microsoft.VisualBasic.Compatibility.VB6.MouseButtonConstants

        Public Sub New(ByRef Button As Microsoft.VisualBasic.Compatibility.VB6.MouseButtonConstants)
            MyBase.New()
            Me.Button = Button
        End Sub

    End Class

#Region " Vom Komponenten-Designer generierter Code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Both colours start as Color.Empty and the status as False until the properties are set.
    ''' </summary>
    Private iRand As BorderStyle 'Randart
    Private iStatus As Boolean 'Zustand
    Private AktCol As Color 'Aktive Farbe
    Private InAktCol As Color 'Inaktive Farbe


    Public Property Border() As BorderStyle
        Get
            Return iRand
        End Get
        Set(ByVal Value As BorderStyle)
            ' The style is applied to the child and then kept for the getter.
            Vordergrund.BorderStyle = Value
            iRand = Value
        End Set
    End Property
    Public Property AktiveColor() As Color
        Get
            Return AktCol
        End Get
        Set(ByVal Value As Color)
            ' Only a real change recolours. ChangeLook shows the colour that matches the state, so
            ' a new active colour has no visible effect while Status is False.
            If AktCol <> Value Then
                AktCol = Value
                ChangeLook()
            End If
        End Set
    End Property
    Public Property InAktiveColor() As Color
        Get
            Return InAktCol
        End Get
        Set(ByVal Value As Color)
            If InAktCol <> Value Then
                InAktCol = Value
                ChangeLook()
            End If
        End Set
    End Property
    Public Property Status() As Boolean
        Get
            Return iStatus
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike the colour setters, this reapplies the look even when the value is unchanged.
            iStatus = Value
            ChangeLook()
        End Set
    End Property
    Private Sub ChangeLook()
        If iStatus = False Then
            Vordergrund.BackColor = InAktCol
        Else
            Vordergrund.BackColor = AktCol
        End If
    End Sub

End Class
