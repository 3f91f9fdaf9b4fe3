' Collection of project documents. It gives its base fixed settings and the project file filter,
' and it creates every new document as a ProjectDocument whose parent is this collection.
Namespace AddInBridge
Friend Class DocumentCollection
    Inherits _7cadAppForm.Document0s(Of ProjectDocument)

    Public Sub New()
        MyBase.New(True, New String() {Resources.LabelStrings.ProjectFileFilter}, False)
    End Sub

    Protected Overrides Function NewDoc0(ByVal filepath As String, ByVal parent As _7cadAppForm.Document0s(Of ProjectDocument), Optional ByVal lock As Boolean = False) As ProjectDocument
        Return New ProjectDocument(filepath, Me)
    End Function

    ''' <summary>
    ''' Shadows exposes the base ActiveDocument again, typed as ProjectDocument, so callers don't
    ''' need to cast.
    ''' </summary>
    Public Shadows Property ActiveDocument As ProjectDocument
        Get
            Return MyBase.ActiveDocument
        End Get
        Set(ByVal value As ProjectDocument)
            MyBase.ActiveDocument = value
        End Set
    End Property
End Class
End Namespace
