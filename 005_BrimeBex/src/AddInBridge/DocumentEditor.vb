' Connects the project documents to the publish form. When the base editor asks to move data
' between the editor and a document, this passes the collection's active document to the form's
' CaptureState or RestoreState.
Namespace AddInBridge
Friend Class DocumentEditor
    Inherits _7cadAppForm.Document0Controls(Of ProjectDocument)

    Public PublishForm As BrimeBex.frmDSTPublish

    Public Sub New(ByVal documents As DocumentCollection, ByVal form As BrimeBex.frmDSTPublish)
        MyBase.New(documents, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AutoSave = False
        PublishForm = form
    End Sub

    Public Overrides Sub LoadEditorToDocument(Optional ByVal doc As ProjectDocument = Nothing)
        PublishForm.CaptureState(mDocument0s.ActiveDocument)
    End Sub

    Public Overrides Sub LoadDocumentToEditor(Optional ByVal doc As ProjectDocument = Nothing)
        PublishForm.RestoreState(mDocument0s.ActiveDocument)
    End Sub
End Class
End Namespace
