Friend NotInheritable Partial Class ServiceSettings

End Class
