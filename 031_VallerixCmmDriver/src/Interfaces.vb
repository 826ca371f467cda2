Imports Vallerix.Geometry
Imports System.Runtime.InteropServices
Namespace Vallerix.Cmm.Driver
    ''' <summary>
    ''' Interface for all known Path 
    ''' </summary>
    ''' <remarks>
    ''' to have an imlementation of a version 3.0.xxxx.xx A full implementation that allows
    ''' processing on server side, depending on the CMM and the Vallerix Server architecture
    ''' string are translate to objects as std:vector templates. 
    ''' </remarks>
    Public Interface IMovePoint
        Inherits IPoint3D


        ''' <summary>
        ''' The same member name R appears in IProbePoint. Implementers of both interfaces see two
        ''' separate contracts.
        ''' </summary>
        Property R() As Double
        Property Type() As CncMoveTypes
        ''' <summary>
        ''' CMC.Motors.E
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Velocity() As Double
        Property PunctureCount() As Double
        ''' <summary>
        ''' scanvektor i
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property XRotation() As Double
        ''' <summary>
        ''' scanvektor j
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property YRotation() As Double
        ''' <summary>
        ''' scanvektor k
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ZRotation() As Double
        Property XRotationTarget() As Double
        Property YRotationTarget() As Double
        Property ZRotationTarget() As Double
        ''' <summary>
        ''' MoveID is also declared on IProbePoint, with the same name and type.
        ''' </summary>
        Property MoveID() As Integer

        ''' <summary>
        ''' the server messages: G1 makro 961 define the probe trigger engine, 
        ''' </summary>
        ''' <param name="scale"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function ToRegisters32Int(ByVal scale As Integer) As Integer()
        ''' <summary>
        ''' IProbePoint declares its own ToStringFields. A class implementing both interfaces must
        ''' satisfy each declaration.
        ''' </summary>
        Function ToStringFields() As String


    End Interface
    ''' <summary>
    ''' Interface for all known  Point 
    ''' </summary>
    ''' <remarks>
    ''' to have an imlementation of a version 3.0.xxxx.xx A full implementation that allows
    ''' processing on server side, depending on the CMM and the Vallerix Server architecture
    ''' string are translate to objects as std:vector templates. 
    ''' </remarks>
    Public Interface IProbePoint
        Inherits IPoint3D
        ''' <summary>
        ''' R is Double here, as in IMovePoint.
        ''' </summary>
        Property R() As Double

        Property X2Y2() As Double
        Property D() As Double
        Property E() As Double
        Property Iv() As Double
        Property Jv() As Double
        Property Kv() As Double
        Property Pv() As Double
        Property Qv() As Double
        Property Rv() As Double
        Property MoveID() As Integer
        ''' <summary>
        ''' PointID exists only here. IMovePoint carries MoveID alone.
        ''' </summary>
        Property PointID() As Integer

        ''' <summary>
        ''' returns the values of the point to form a Vallerix Server message code.
        ''' </summary>
        ''' <returns>"x=1 x=2 d=4 z=0.123 ..."</returns>
        ''' <remarks></remarks>
        Function ToStringFields() As String

        ''' <summary>
        ''' Parses the values to a string containing the coordinates of a 3 d model
        ''' </summary>
        ''' <returns>"x=1 y=2 z=4"</returns>
        ''' <remarks></remarks>
        Overloads Function ToString() As String
    End Interface
End Namespace
