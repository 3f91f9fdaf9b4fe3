' Lets AutoLISP pick drawings and layouts through a dialog, read or rewrite the sheet-set file
' path stored in a drawing, and match sheet-set sheets to layouts by handle. Lisp arguments become
' a SelectDwgObjectOptions, the options drive the selection form, and the form's (path, layout
' names) pairs come back as a nested Lisp list. Activate sets the shared IsActivated flag and the
' message box title, so it must run before MessageBoxShow for the title to be set. The sheet-set
' helpers open each sheet's drawing hidden and look up each layout inside one transaction.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports BrimeBex.AutoCAD_SheetSet
Imports System.Windows.Forms

Namespace BrimeBex.AutoCAD_Select
Public Class Commons
    Private Sub New()
    End Sub
    ''' <summary>
    ''' True only after Activate receives the exact fixed string; any later call with another string
    ''' sets it back to False.
    ''' </summary>
    Friend Shared IsActivated As Boolean
    ''' <summary>
    ''' Stays Nothing until Activate runs. MessageBoxShow reads it as the caption.
    ''' </summary>
    Private Shared _messageBoxTitle As String
    Public Shared Sub Activate(ByVal pass As String, Optional ByVal MessageBoxTitle As String = "Drawing Tools")
        IsActivated = (pass = "<ACTIVATION_KEY>")
        _messageBoxTitle = MessageBoxTitle
    End Sub

    Public Shared Sub MessageBoxShow(ByVal msg As String)
        MessageBox.Show(msg, _messageBoxTitle)
    End Sub
#Region " Lisp Functions "

    ''' <summary>
    ''' Builds a list such as (("a.dwg" ("Layout1" "Layout2")) ("b.dwg" ())), with one path and a
    ''' list of its layout names for each selected drawing.
    ''' </summary>
    <LispFunction("l+SelectDrawingObjects")> _
    Public Shared Function SelectObject(ByVal args As ResultBuffer) As ResultBuffer
        Commons1.Activate("<ACTIVATION_KEY>")
        ToolBox.Commons1.Activate("<ACTIVATION_KEY>")
        Dim setOpts As New SelectDwgObjectOptions

        ' The defaults are set before parsing, so trailing arguments the caller leaves out keep
        ' these values.
        setOpts.ObjectTypeName = ""
        setOpts.ObjectNameWildCard = ""

        setOpts.MultiSelect = True
        setOpts.OpenDrawingLater = True
        setOpts.NoEditWildcard = True

        ' Any parse exception prints the usage line and returns Nothing, which Lisp receives as
        ' nil.
        Try
            Args_To_SelectDwgObjectOptions(args, setOpts)
        Catch ex As System.Exception
            Commons1.ThisEditor.WriteMessage(" *bad arguments* (folderpath objecttype namewildcard [multi] [nosubfolder] [noemptyfolder] [opendrawinglater] [nobrowse] [noeditwildcard])")
            Return Nothing
        End Try

        Dim selected As List(Of Object) = SelectDrawingObject(setOpts)
        ' Nothing here means the dialog was not closed with OK.
        If selected Is Nothing Then
            Return Nothing
        End If

        Dim nrb As New ResultBuffer
        nrb.Add(New TypedValue(LispDataType.ListBegin))
        ' Each element must be indexable, with a String at index 0 and a List(Of String) at index
        ' 1. Any other shape throws at the CType.
        For Each sel As Object In selected
            Dim dwgfilepath As String = CType(sel(0), String)
            Dim layoutNames As List(Of String) = CType(sel(1), List(Of String))

            nrb.Add(New TypedValue(LispDataType.Text, dwgfilepath))
            nrb.Add(New TypedValue(LispDataType.ListBegin))
            For Each layoutname As String In layoutNames
                nrb.Add(New TypedValue(LispDataType.Text, layoutname))
            Next
            nrb.Add(New TypedValue(LispDataType.ListEnd))
        Next
        nrb.Add(New TypedValue(LispDataType.ListEnd))

        ' The saved drawing files are cleared only after a successful selection. The cancel and
        ' bad-argument paths return before this line.
        DrawingFile.ClearSavedDrawingFiles()
        Return nrb

    End Function

    ''' <summary>
    ''' Arguments map by position. Fewer than nine leave the remaining defaults, and arguments past
    ''' the ninth are ignored. A flag is true for any value that is not nil, including 0. For
    ''' example, ("C:/dwgs" "Block" "*" T nil) gives MultiSelect True and NoSubFolder False.
    ''' </summary>
    Private Shared Sub Args_To_SelectDwgObjectOptions(ByVal args As ResultBuffer, ByRef setSelectOpts As SelectDwgObjectOptions)
        Dim i As Integer = 0
        For Each rb As TypedValue In args
            i += 1
            Select Case i
                Case 1 : setSelectOpts.FolderPath = rb.Value.ToString
                Case 2 : setSelectOpts.ObjectTypeName = rb.Value.ToString
                Case 3 : setSelectOpts.ObjectNameWildCard = rb.Value.ToString
                Case 4 : setSelectOpts.MultiSelect = (Not rb.TypeCode = LispDataType.Nil)
                Case 5 : setSelectOpts.NoSubFolder = (Not rb.TypeCode = LispDataType.Nil)
                Case 6 : setSelectOpts.NoEmptyFolder = (Not rb.TypeCode = LispDataType.Nil)
                Case 7 : setSelectOpts.OpenDrawingLater = (Not rb.TypeCode = LispDataType.Nil)
                Case 8 : setSelectOpts.NoBrowseOtherFolder = (Not rb.TypeCode = LispDataType.Nil)
                Case 9 : setSelectOpts.NoEditWildcard = (Not rb.TypeCode = LispDataType.Nil)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The options are handed to the form through its field before the modal dialog opens. Only OK
    ''' returns the form's selection, and the form is disposed on both paths.
    ''' </summary>
    Public Shared Function SelectDrawingObject(ByVal selectOpts As SelectDwgObjectOptions) As List(Of Object)
        Dim dia As New AutoCadUi.DrawingSelectForm
        dia._selectOptions = selectOpts
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(dia) = DialogResult.OK Then
            Dim selected As List(Of Object) = dia.GetSelection
            dia.Close()
            dia.Dispose()
            Return selected
        End If

        dia.Dispose()
        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' Every GetNodeFromItem overload below narrows the argument type and passes the tree's root
    ''' Nodes collection to this method.
    ''' </summary>
    Public Shared Function GetNodeFromObject(ByVal obj As Object, ByVal Nods As TreeNodeCollection) As TreeNode
        Return AutoCAD_SheetSet.SheetSet.GetNodeFromObject(obj, Nods)
    End Function
    Public Shared Function GetNodeFromItem(ByVal sheetset As AutoCAD_SheetSet.SheetSet, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(sheetset, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal subset As AutoCAD_SheetSet.SubSet, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(subset, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal sheet As AutoCAD_SheetSet.Sheet, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(sheet, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal dwgFolder As DrawingFolder, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(dwgFolder, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal dwgFile As DrawingFile, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(dwgFile, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal dwgObj As DrawingObject, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(dwgObj, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal dsd As AutoCAD_SheetSet.dsdSet, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(dsd, tv.Nodes)
    End Function
    Public Shared Function GetNodeFromItem(ByVal dsdSh As AutoCAD_SheetSet.dsdSheet, ByVal tv As TreeView) As TreeNode
        Return GetNodeFromObject(dsdSh, tv.Nodes)
    End Function
    ''' <summary>
    ''' Returns the node's Tag. A Nothing node throws.
    ''' </summary>
    Public Shared Function GetItemFromNode(ByVal nod As TreeNode) As Object
        Return nod.Tag
    End Function
    ''' <summary>
    ''' The new path argument is optional. A missing argument or a Nothing buffer throws, the
    ''' exception is swallowed and newpath stays Nothing, so the call only reads. A Nothing result
    ''' becomes nil. An empty string is returned as empty text.
    ''' </summary>
    <LispFunction("l+GetAssociatedSheetSetPath")>
    Public Shared Function lispGetAssSheetSetPath(ByVal args As ResultBuffer) As TypedValue
        Dim newpath As String = Nothing
        Try
            newpath = args.AsArray(0).Value.ToString
        Catch ex As System.Exception
        End Try
        Dim res As String = GetAssociatedSheetSetPath(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database, newpath)
        If res Is Nothing Then
            Return New TypedValue(LispDataType.Nil)
        Else
            Return New TypedValue(LispDataType.Text, res)
        End If
    End Function
    ''' <summary>
    ''' Returns "" when the database has no named objects dictionary or that dictionary has no
    ''' AcSheetSetData entry. Returns Nothing when the entry lacks ShSetFileName. Otherwise returns
    ''' the stored text. A Nothing or "" setnewpath means read only, because VB treats Nothing = ""
    ''' as True.
    ''' </summary>
    Public Shared Function GetAssociatedSheetSetPath(ByVal db As Database, Optional ByVal setnewpath As String = Nothing) As String
        If db.NamedObjectsDictionaryId = ObjectId.Null Then
            Return ""
        End If

        Dim oldpath As String = Nothing
        Dim AcSheetSetDataId As ObjectId
        Dim ssFileNameId As ObjectId
        Dim namedDict As DBDictionary
        Using tr As Transaction = db.TransactionManager.StartTransaction
            namedDict = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead)
            ' GetAt throws when the key is absent. Swallowing the exception leaves the ID Null,
            ' which the next check handles.
            Try
                AcSheetSetDataId = namedDict.GetAt("AcSheetSetData")
            Catch ex As System.Exception
            End Try
            If AcSheetSetDataId = ObjectId.Null Then
                Return ""
            End If

            Dim dict As DBDictionary
            dict = TryCast(tr.GetObject(AcSheetSetDataId, OpenMode.ForRead), DBDictionary)
            Try
                ssFileNameId = dict.GetAt("ShSetFileName")
            Catch ex As System.Exception
            End Try
            If ssFileNameId = ObjectId.Null Then
                Return Nothing
            End If

            Dim xrec As Xrecord
            xrec = TryCast(tr.GetObject(ssFileNameId, OpenMode.ForRead), Xrecord)
            Dim rb As New ResultBuffer
            oldpath = Nothing
            ' In read mode the loop stops at the first Text item. In write mode every Text item is
            ' replaced by setnewpath, other items are copied unchanged, and oldpath ends up
            ' holding the last Text value.
            For Each item As TypedValue In xrec.Data
                If item.TypeCode = DxfCode.Text Then
                    oldpath = item.Value.ToString
                    If Not setnewpath = "" Then
                        ' The record is opened for read, so it must be upgraded before its Data
                        ' can be assigned.
                        xrec.UpgradeOpen()
                        rb.Add(New TypedValue(DxfCode.Text, setnewpath))
                    Else
                        Exit For
                    End If
                Else
                    rb.Add(item)
                End If
            Next
            ' The commit happens only when a new path was given and an old text value existed.
            ' Otherwise the Using disposes the transaction without a commit, so nothing is
            ' written.
            If Not setnewpath = "" Then
                If Not oldpath = "" Then
                    xrec.Data = rb
                    tr.Commit()
                End If
            End If
            Return oldpath
        End Using
    End Function

    ''' <summary>
    ''' Layout handles are compared as strings. A sheet with no matching layout gets FoundLayoutName
    ''' "". The transaction belongs to the AcadDrawing, which the caller provides and disposes.
    ''' </summary>
    Public Shared Sub FindLayout(ByVal sheet As Sheet, ByVal mdwg As AcadDrawing)
        Dim t As Transaction = mdwg.Transaction
        Dim LayoutId As ObjectId
        Dim foundLayout As Autodesk.AutoCAD.DatabaseServices.Layout = Nothing
        ' A layout that does not match is reset to Nothing, so after the loop foundLayout is set only
        ' on a handle match.
        For Each kvp As DictionaryEntry In mdwg.Layouts(OpenMode.ForRead)
            LayoutId = CType(kvp.Value, ObjectId)
            foundLayout = t.GetObject(LayoutId, OpenMode.ForRead)
            If foundLayout.Handle.ToString = sheet.LayoutHandle Then
                Exit For
            Else
                foundLayout = Nothing
            End If
        Next
        If foundLayout Is Nothing Then
            sheet.FoundLayoutName = ""
        Else
            sheet.FoundLayoutName = foundLayout.LayoutName
        End If
    End Sub
    ''' <summary>
    ''' Both Activate calls come first so the sheet-set and Commons1 helpers are enabled. Each
    ''' drawing is then opened hidden, and FindLayout runs for the visited sheets whose FilePath
    ''' equals the opened drawing's path.
    ''' </summary>
    Public Shared Sub FindLayouts(ByVal sheetset As SheetSet)
        AutoCAD_SheetSet.SheetSet.Activate("<ACTIVATION_KEY>", "")
        Commons1.Activate("<ACTIVATION_KEY>")

        Dim processedSheets As New List(Of Sheet)
        For Each subset As SubSet In sheetset.Root.SubSets
            For Each sheet As Sheet In subset.Sheets
                ' Skips a Sheet object that was already added to processedSheets.
                If Not processedSheets.Contains(sheet) Then
                    Dim openedByIt As Document = Nothing
                    ' openedByIt is returned ByRef. When it stays Nothing, the database is
                    ' disposed here after use. Otherwise it is left undisposed.
                    Dim tdb As Database = Commons1.OpenDwgAsHiddenDatabase(sheet.FilePath, openedByIt)
                    Dim twg As Transaction = tdb.TransactionManager.StartTransaction
                    ' The transaction is disposed without a commit, so the read-only lookups leave
                    ' the drawing unchanged.
                    Using twg
                        Dim adwg As New AcadDrawing(tdb, twg)
                        For Each sset As SubSet In sheetset.Root.SubSets
                            For Each tsheet As Sheet In subset.Sheets
                                If sheet.FilePath = tsheet.FilePath Then
                                    processedSheets.Add(sheet)
                                    FindLayout(tsheet, adwg)
                                End If
                            Next
                        Next
                    End Using
                    If openedByIt Is Nothing Then
                        tdb.Dispose()
                    End If
                End If
            Next
        Next
    End Sub

End Class

End Namespace 'BrimeBex.AutoCAD_Select
