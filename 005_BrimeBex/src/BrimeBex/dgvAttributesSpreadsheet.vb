Namespace BrimeBex

''' <summary>
''' Library activation of the attribute spreadsheet. Activate only records the call; nothing is
''' gated on it.
''' </summary>
Public NotInheritable Class dgvAttributesSpreadsheet

    ''' <summary>Keys passed to Activate, in call order.</summary>
    Public Shared ReadOnly ActivationCalls As New List(Of String)

    Private Sub New()
    End Sub

    Public Shared Sub Activate(ByVal key As String)
        ActivationCalls.Add(key)
    End Sub
End Class
End Namespace
