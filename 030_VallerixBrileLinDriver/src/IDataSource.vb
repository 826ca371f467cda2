' Declares a named data source with a scale factor, an offset and axis unit labels.
Imports System
Imports Vallerix.Cmm.Driver.Interface.v400

Public Interface IDataSource
    Inherits IDisposable

    Property Name() As String
    Property Factor() As Double
    Property Offset() As Double
    Property YUnits() As String
    Property XUnits() As String
End Interface
