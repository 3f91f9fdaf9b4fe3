' Gives AutoCAD a Lisp function that toggles a shared showDialogs flag, plus a helper that returns
' a drawing already open or opens it. When a drawing is opened with createTempTitle while
' showDialogs is False, an AppMsgWatcher is connected before OpenDrawing and stopped afterwards.
' Otherwise the drawing opens without a watcher.
Imports FENROTOR_API
Imports Autodesk.AutoCAD.Runtime

Namespace BrimeBex

Public Class AutoCAD_API
    Private Shared showDialogs As Boolean = False

    <LispFunction("l+FENROTORBatchPublish_DialogShooter")>
    Public Shared Sub ToggleDialogShooter()
        ' The flag starts False, so the first call turns dialogs on, and the message prints the
        ' new value.
        showDialogs = Not (showDialogs)
        Commons1.ThisEditor.WriteMessage(Resources.LabelStrings.DialogShooterLabel & showDialogs.ToString)
    End Sub

    Friend Shared Function GetOrOpenDocument(ByVal dwgPath As String,
                                       ByVal isReadOnly As Boolean,
                                       Optional ByRef wasOpen As Boolean = False,
                                       Optional ByVal createTempTitle As Boolean = False,
                                       Optional ByVal tempFolder As String = "") As Autodesk.AutoCAD.ApplicationServices.Document
        Dim docToReturn As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim cadWatcher As AppMsgWatcher = Nothing
        ' Upper-casing makes the match with doc.Name case-insensitive, and the upper-cased path is
        ' also what OpenDrawing receives.
        dwgPath = dwgPath.ToUpper
        For Each doc As Autodesk.AutoCAD.ApplicationServices.Document In Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
            If doc.Name.ToUpper = dwgPath Then
                docToReturn = doc
                ' wasOpen is only ever set True here. When no open document matches, it keeps
                ' whatever value the caller passed by reference.
                wasOpen = True
                Exit For
            End If
        Next
        If docToReturn Is Nothing Then
            If createTempTitle Then

                ' With dialogs shown, cadWatcher stays Nothing, and every later StopControl call
                ' is skipped by its null check.
                If Not showDialogs Then cadWatcher = New AppMsgWatcher()
                Dim waitInfo As String = Resources.LabelStrings.WaitInfo
                Try
                    If Not showDialogs Then cadWatcher.ConnectToCADApp(waitInfo,
                                             New String() {Resources.LabelStrings.WatchedDialogTitle},
                                             Nothing, Nothing,
                                             tempFolder, Nothing)
                    docToReturn = Commons1.OpenDrawing(dwgPath, isReadOnly)
                Catch ex As Exception
                    ' StopControl runs before the rethrow, and Finally calls it again. Each call
                    ' sits in its own Try, so a failure there cannot replace the open error.
                    Try
                        If Not cadWatcher Is Nothing Then cadWatcher.StopControl()
                    Catch ex1 As Exception
                    End Try
                    Throw ex
                Finally
                    Try
                        If Not cadWatcher Is Nothing Then cadWatcher.StopControl()
                    Catch ex1 As Exception
                    End Try
                End Try
            Else
                ' Without createTempTitle, no watcher is used, whatever showDialogs holds.
                docToReturn = Commons1.OpenDrawing(dwgPath, isReadOnly)
            End If
        End If
        Return docToReturn
    End Function

End Class

End Namespace
