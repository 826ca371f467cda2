''' <summary>
''' The other partial part of this class supplies the synchronized Default instance.
''' </summary>
Public NotInheritable Class ServiceSettings

End Class
