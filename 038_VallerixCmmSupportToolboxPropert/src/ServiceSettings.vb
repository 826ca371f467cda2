Partial Friend NotInheritable Class ServiceSettings

End Class
