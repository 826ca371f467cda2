' Dictionary keyed by CmcMotors, so it holds at most one Motor per axis.
Imports Vallerix.Geometry
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
    Public Class Motors
        Inherits System.Collections.Generic.Dictionary(Of Vallerix.BrileLin.Driver.CmcMotors, Motor)

    End Class
End Namespace
