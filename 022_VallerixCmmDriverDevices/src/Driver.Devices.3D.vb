' Defines the contract for one motion target: X, Y, Z and R position, move type, velocity,
' puncture count, current and target rotation about each axis, and a move ID. It also converts the
' target into integer register arrays at a given scale, a field string or an interface structure.
Imports System.Math

Public Interface IMovePoint
    Property X() As Double
    Property Y() As Double
    Property Z() As Double
    Property R() As Double
    Property Type() As CncMoveTypes
    Property Velocity() As Double
    Property PunctureCount() As Double
    Property XRotation() As Double
    Property YRotation() As Double
    Property ZRotation() As Double
    Property XRotationTarget() As Double
    Property YRotationTarget() As Double
    Property ZRotationTarget() As Double
    Property MoveID() As Integer
    Function ToRegisters24Int(ByVal scale As Integer) As Integer()
    Function ToRegisters32Int(ByVal scale As Integer) As Integer()
    Function ToStringFields() As String
    Function ToStructMovePoint() As Cmm.Driver.[Interface].v400.tMovePoint
End Interface
