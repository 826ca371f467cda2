' Collection that maps each CmcAxes value to its Axis object, inheriting all Dictionary behaviour,
' and exposed to COM under the fixed class, interface and events GUIDs.
Imports System.Runtime.InteropServices

Namespace Vallerix.Cmm.Driver

    <ComClass(Axes.ClassId, Axes.InterfaceId, Axes.EventsId)> _
    Public Class Axes
        Inherits Dictionary(Of CmcAxes, Axis)


        Public Const ClassId As String = "F9B26220-8E93-45ef-A01A-44160EB4FC04"
        Public Const InterfaceId As String = "08F2F004-6D82-4b31-B7D4-B6C26194C629"
        Public Const EventsId As String = "7A07321F-43FF-487c-80B1-75704A52208F"

    End Class

End Namespace
