' Project document whose whole content is one clsRunData object stored as JSON. Read replaces
' RunData with the object deserialized from the file, Write serializes RunData to the given
' location, and both report True.
Namespace AddInBridge
Friend Class ProjectDocument
    Inherits _7cadAppForm.Document0

    Public RunData As BrimeBex.clsRunData

    Public Sub New(ByVal filepath As String, ByVal parent As DocumentCollection)
        MyBase.New(filepath, parent, False)
        ' A new clsRunData is created only if RunData is still Nothing after the base constructor,
        ' so a value already set during base construction is kept.
        If RunData Is Nothing Then
            RunData = New BrimeBex.clsRunData
        End If
    End Sub

    Protected Overrides Function Read(ByVal filepath As String) As Boolean
        RunData = CType(_7cadAppForm.Json.JsonSerialize_New(GetType(BrimeBex.clsRunData), filepath, Nothing), BrimeBex.clsRunData)
        Return True
    End Function

    Protected Overrides Function Write(ByVal newfilelocation As String) As Boolean
        _7cadAppForm.Json.JasonSerialize_ToFile(RunData, GetType(BrimeBex.clsRunData), newfilelocation, False)
        Return True
    End Function
End Class
End Namespace
