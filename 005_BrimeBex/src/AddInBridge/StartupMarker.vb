Namespace AddInBridge
''' <summary>
''' Declares no members, so it can only be used by its type.
''' </summary>
Friend Class StartupMarker
End Class
End Namespace
