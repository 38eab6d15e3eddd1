Namespace MAP
''' <summary>
''' Declares no members of its own inside the MAP namespace.
''' </summary>
Class Application

End Class
End Namespace
