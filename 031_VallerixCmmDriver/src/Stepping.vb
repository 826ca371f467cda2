Imports Vallerix.Geometry
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports Vallerix.Cmm.Driver
Namespace Vallerix.Cmm.Driver
    ''' <summary>
    ''' ComClass exposes Stepping to COM under the three GUIDs below. Changing them breaks
    ''' registered clients.
    ''' </summary>
    <ComClass(Stepping.ClassId, Stepping.InterfaceId, Stepping.EventsId)> _
    Public Class Stepping
        Inherits Vallerix.Cmm.Driver.CmcHelper
        ''' <summary>
        ''' Shadows hides any same-named constants of CmcHelper, so ComClass uses these values.
        ''' </summary>
        Public Shadows Const ClassId As String = "8A24E6F7-0C77-42c5-8835-0AEA1477E93C"
        Public Shadows Const InterfaceId As String = "E5C69E3F-C7ED-4dde-ADE6-9514D6DA782F"
        Public Shadows Const EventsId As String = "4B694BBD-2D5C-439a-B839-C3E7EF62EFD3"
        ''' <summary>
        ''' constructor
        ''' </summary>
        ''' <param name="controller"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef controller As BrileLin.Driver.Controller)
            MyBase.New(controller)

        End Sub


        ''' <summary>
        ''' not in use
        ''' </summary>
        ''' <value>0-not active, 1 or -1 active (materialside-in),-2 or-3</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScanPlane() As ScanPlanes
            Get
                Dim p As Double
                p = Val(Send("P156"))

                Return CType(CInt(p), ScanPlanes)
            End Get
            Set(ByVal Value As ScanPlanes)
                ' Math.Abs drops the sign, so this setter only ever writes a non-negative value to
                ' P156. For example, yz writes 3.
                Send("P156=" + CStr(Math.Abs(CInt(Value))))
            End Set
        End Property

        ''' <summary>
        ''' not in use
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScanAcc() As Double
            Get
                Return Val(Send("P158"))
            End Get
            Set(ByVal value As Double)
                Send("P158=" + value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property
        ''' <summary>
        ''' not in use, but reserved for resticting the velocity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScanVel() As Double
            Get
                Return Val(Send("P159"))

            End Get
            Set(ByVal value As Double)
                Send("P159=" + value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>
        ''' not in use
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SteppingWidth() As Double
            Get
                Return Val(Send("P160"))
            End Get
            Set(ByVal value As Double)
                Send("P160=" + value.ToString(System.Globalization.CultureInfo.InvariantCulture))

            End Set
        End Property
        ''' <summary>
        ''' P161 Schrittweite senkrecht zur Fläche
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SteppingHeight() As Double
            Get
                ' P161 is also written by the separate write-only property SteppinHeight. Both
                ' names refer to the same controller variable.
                Return Val(Send("P161"))

            End Get
        End Property
        ''' <summary>
        ''' not in use
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public WriteOnly Property SteppinHeight() As Double
            Set(ByVal Value As Double)
                ' This writes the same P161 that SteppingHeight reads.
                Send("P161=" + Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property
        ''' <summary>
        ''' P162 Punktabstand für die Abtastung (Vorwärtsbewegung, im wesentlichen
        ''' entlang der Fläche
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>not in use</remarks>
        Public Property SteppingDepth() As Double
            Get
                ' P162 is read and written as a plain number, with no conversion.
                Return Val(Send("P162"))

            End Get
            Set(ByVal value As Double)
                Send("P162=" + value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

    End Class
End Namespace
