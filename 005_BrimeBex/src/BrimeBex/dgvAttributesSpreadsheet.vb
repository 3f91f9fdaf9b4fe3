Namespace BrimeBex

''' <summary>
''' Library activation of the attribute spreadsheet. Nothing is gated on the key.
''' </summary>
Public NotInheritable Class dgvAttributesSpreadsheet

    Public Shared Sub Activate(ByVal key As String)
    End Sub
End Class
End Namespace
