' Fills and manages the drawing tree of the publish form. The add menu items load sheet sets, DSD
' sets, folders, open drawings or browsed drawings into TreeviewAcadSelect, then refresh the tree
' through OnDrawingsLoaded and, for set or folder loads, bold its prime nodes. For sheets and
' drawing objects, LoadMatchingBrefs opens the drawing and the result, the title block references
' on the item's layout, is stored in XTagObject. UpdateCountLabel counts the items that hold such
' a list and writes the total to LbDesc. The context menu handlers map the selected node's Tag to
' a folder or a drawing path and open it.
Imports AcadApplication = Autodesk.AutoCAD.ApplicationServices.Application
Imports AcadDocument = Autodesk.AutoCAD.ApplicationServices.Document
Imports BrimeBex.AutoCAD_Select

Namespace BrimeBex
Partial Public Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the references to the title block named in TxTitleBlockName that lie on the given
    ''' layout of the drawing. It returns Nothing once the form is disposed, and an empty list when
    ''' no name is entered or the drawing fails to open.
    ''' </summary>
    Private Function LoadMatchingBrefs(ByVal drawingPath As String, ByVal layoutName As String) As List(Of BrefData)
        If Me.IsDisposed Then Return Nothing
        Dim matches As New List(Of BrefData)
        If TxTitleBlockName.Text = Resources.LabelStrings.Blank Then Return matches

        ' The title block name is the only block name passed in. The loop below then keeps only
        ' definitions flagged matched.
        Dim drawingData As DwgData = DwgData.LoadDrawing(
            drawingPath, {TxTitleBlockName.Text}, True, False, False, Nothing, Nothing)

        ' The layout name is uppercased once here, so the layout comparison below is
        ' case-insensitive.
        layoutName = layoutName.ToUpper

        ' A drawing that fails to open still returns an empty list rather than Nothing.
        ' UpdateCountLabel counts any non-Nothing XTagObject, so such an item is still counted.
        If Not drawingData.errorOpen Then
            For Each blockDef As BdefData In drawingData
                If blockDef.matched Then
                    For Each blockRef As BrefData In blockDef
                        ' Stored layout strings are checked for the resource prefix and suffix,
                        ' then exactly one character is cut from each end. For example, a stored
                        ' layout of 8 characters gives Substring(1, 6), and those six inner
                        ' characters are compared.
                        If blockRef.layout.StartsWith(Resources.LabelStrings.LayoutPrefix) AndAlso
                      blockRef.layout.EndsWith(Resources.LabelStrings.LayoutSuffix) AndAlso
                      blockRef.layout.Substring(1, blockRef.layout.Length - 2).ToUpper = layoutName Then
                            matches.Add(blockRef)
                        End If
                    Next
                End If
            Next
        End If

        Return matches
    End Function

    ''' <summary>
    ''' Tags each Sheet in the sheet set with its matching title block references and looks up its
    ''' tree node. Items that are not Sheet are skipped. Nothing happens at all when no title block
    ''' name is entered. The count label is refreshed once, after the loop.
    ''' </summary>
    Private Sub ProcessSheetSet(ByVal ss As AutoCAD_SheetSet.SheetSet)
        If TxTitleBlockName.Text = Resources.LabelStrings.Blank Then Exit Sub
        For Each item As Object In ss.AllItems.Values
            Dim sheet As AutoCAD_SheetSet.Sheet = TryCast(item, AutoCAD_SheetSet.Sheet)
            If sheet Is Nothing Then Continue For
            ' Clearing first means that if LoadMatchingBrefs throws, the sheet ends up with no
            ' list rather than a stale one.
            sheet.XTagObject = Nothing
            sheet.XTagObject = LoadMatchingBrefs(sheet.FilePath, sheet.LayoutName)
            TreeviewAcadSelect.GetNodeFromObject(sheet)

        Next
        UpdateCountLabel()
    End Sub

    ''' <summary>
    ''' Does the same tagging for a DSD set, whose Drawings map holds a list of sheets for each
    ''' drawing; each sheet's Path and Name give the drawing and the layout. Unlike ProcessSheetSet
    ''' it does not stop on a blank title block name (LoadMatchingBrefs then returns empty lists),
    ''' and it refreshes the count label after each drawing's list.
    ''' </summary>
    Private Sub ProcessDsdSet(ByVal dsdSet As AutoCAD_SheetSet.dsdSet)
        For Each sheets As List(Of AutoCAD_SheetSet.dsdSheet) In dsdSet.Drawings.Values
            For Each sheet As AutoCAD_SheetSet.dsdSheet In sheets
                sheet.XTagObject = Nothing
                sheet.XTagObject = LoadMatchingBrefs(sheet.Path, sheet.Name)
                TreeviewAcadSelect.GetNodeFromObject(sheet)
            Next
            UpdateCountLabel()
        Next
    End Sub
    ''' <summary>
    ''' Updates one drawing-object node. References are reloaded, using the parent drawing's path
    ''' and the object's name as the layout, only when the tree's selection type equals
    ''' SelectObjectTypeName; otherwise the existing XTagObject is kept. The node text is the plain
    ''' name, or in preview mode the name ResolveDrawingObjectName builds from the formula, which
    ''' also sets the error flag.
    ''' </summary>
    Private Sub ProcessDrawingObject(ByVal drawingItem As AutoCAD_Select.DrawingObject, ByVal mNode As TreeNode)
        If TreeviewAcadSelect.selectOpts.ObjectTypeName = Resources.LabelStrings.SelectObjectTypeName() Then
            With drawingItem
                .XTagObject = Nothing
                .XTagObject = LoadMatchingBrefs(
                    .Parent.Path, .Name)
            End With
        End If
        mNode.Text = drawingItem.Name
        ' hasError stays False unless preview is on, so nodes turn red only in preview mode.
        Dim hasError As Boolean
        If PreviewFilenameCheckBox.Checked Then
            mNode.Text = ResolveDrawingObjectName(drawingItem, FormulaTextBox.Text, hasError)
        End If

        If hasError Then
            mNode.ForeColor = Color.Red
        Else
            mNode.ForeColor = Color.Black
        End If
        UpdateCountLabel()
    End Sub
    Private Sub BoldPrimeNodes()
        TreeviewAcadSelect.SetPrimeNodesBold()
    End Sub
    ''' <summary>
    ''' After sheet set files are picked, refreshes the tree and bolds its prime nodes. Then it
    ''' looks for the loaded sheet set whose path matches the picked file and, if that set has an
    ''' output folder, sets it as the form's folder path.
    ''' </summary>
    Private Sub OnBrowseSheetSetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddSheetSetMenuItem.Click
        Dim paths() As String = Nothing
        ' If BrowseSheetSet returns False, the handler stops before paths(0) is read.
        If Not TreeviewAcadSelect.BrowseSheetSet(True, paths) Then Exit Sub
        OnDrawingsLoaded()
        BoldPrimeNodes()
        For Each ss As AutoCAD_SheetSet.SheetSet In TreeviewAcadSelect.SheetSets
            ' Only the first browsed path paths(0) is compared, ignoring case. A non-blank output
            ' folder on the matching sheet set becomes the target folder.
            If ss.Path.ToUpper = paths(0).ToUpper Then
                If Not ss.OutputFolderPath = Resources.LabelStrings.Blank Then
                    SetFolderPath(ss.OutputFolderPath)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handles two menu items. AddCurrentMenuItem adds only the active drawing, and shows a message
    ''' when there is none or when its Name is not an existing file. The other item adds every open
    ''' drawing whose Name exists on disk, skips the rest without a message, and refreshes the tree
    ''' once at the end.
    ''' </summary>
    Private Sub OnAddOpenDrawingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCurrentMenuItem.Click, AddAllCurrentDwgsMenuItem.Click
        If sender Is AddCurrentMenuItem Then
            Dim doc As AcadDocument = Commons1.ThisDocument()
            If doc Is Nothing Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.NoActiveDocument)
                Exit Sub
            End If
            If IO.File.Exists(doc.Name) Then
                TreeviewAcadSelect.ShowDwg(doc.Name, Resources.LabelStrings.Blank, True)
                OnDrawingsLoaded()
                Exit Sub
            End If
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.DocumentNotSaved)
            Exit Sub
        End If
        For Each openDoc As AcadDocument In AcadApplication.DocumentManager
            If IO.File.Exists(openDoc.Name) Then
                TreeviewAcadSelect.ShowDwg(openDoc.Name, Resources.LabelStrings.Blank, True)
            End If
        Next
        OnDrawingsLoaded()
    End Sub
    Private Sub OnBrowseDrawingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDwgsMenuItem.Click
        Dim paths() As String = Nothing

        Dim strActiveFmt As String = Resources.LabelStrings.DrawingFileFormat
        ' The tree is refreshed only when BrowseDrawings reports that drawings were picked.
        Dim blnPickdwgs As Boolean = TreeviewAcadSelect.BrowseDrawings(True, paths, strActiveFmt)

        If blnPickdwgs Then
            OnDrawingsLoaded()
        End If
    End Sub

    Private Sub OnAddFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFolderMenuItem.Click
        Dim dlgTitles As String() = {Resources.LabelStrings.FolderDialogTitle, Resources.LabelStrings.FolderDialogDescription}

        Dim mPath As String = Resources.LabelStrings.Blank
        ' The tree is refreshed and its prime nodes bolded only when BrowseFolder returns True.
        If TreeviewAcadSelect.BrowseFolder(mPath, dlgTitles) Then
            OnDrawingsLoaded()
            BoldPrimeNodes()
        End If
    End Sub

    Private Sub OnBrowseDsdSetClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDsdMenuItem.Click
        Dim paths() As String = Nothing
        If Not TreeviewAcadSelect.BrowseDsdSet(True, paths) Then Exit Sub
        OnDrawingsLoaded()
        BoldPrimeNodes()
    End Sub

    ''' <summary>
    ''' UpdateMenuState enables this item only for root nodes. After removal, the summary and the
    ''' count label are recomputed so they no longer include the removed node.
    ''' </summary>
    Private Sub OnRemoveNodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveSelectedMenuItem.Click
        TreeviewAcadSelect.Remove(DstTreeView.SelectedNode, False)
        UpdateSelectionSummary()
        UpdateCountLabel()
    End Sub

    ''' <summary>
    ''' Counts the tree items whose XTagObject holds a title block list and writes the total to
    ''' LbDesc. With ChPlotTitleBlock checked, only drawing objects with a non-Nothing tag are
    ''' counted. Otherwise drawing objects, sheets and DSD sheets with a non-Nothing List(Of
    ''' BrefData) are counted. For example, two tagged sheets plus one untagged drawing object give
    ''' "2" followed by SheetCountSuffix.
    ''' </summary>
    Private Sub UpdateCountLabel()
        ' The count is reset first so each call recounts from scratch. A blank title block name
        ' then leaves both the count at zero and the label blank.
        _drawingObjectCount = 0
        LbDesc.Text = Resources.LabelStrings.Blank
        If TxTitleBlockName.Text = Resources.LabelStrings.Blank Then Exit Sub
        For Each item As Object In TreeviewAcadSelect.AllItems(False)
            Try
                Dim drawingItem As DrawingObject = TryCast(item, DrawingObject)
                If ChPlotTitleBlock.Checked Then
                    If Not drawingItem Is Nothing AndAlso Not drawingItem.XTagObject Is Nothing Then
                        _drawingObjectCount += 1
                    End If
                Else
                    Dim brefList As List(Of BrefData) = Nothing
                    If Not drawingItem Is Nothing Then
                        brefList = CType(drawingItem.XTagObject, List(Of BrefData))
                    Else
                        Dim sheet As AutoCAD_SheetSet.Sheet = TryCast(item, AutoCAD_SheetSet.Sheet)
                        If Not sheet Is Nothing Then
                            brefList = CType(sheet.XTagObject, List(Of BrefData))
                        Else
                            Dim dsdSheetItem As AutoCAD_SheetSet.dsdSheet = TryCast(item, AutoCAD_SheetSet.dsdSheet)
                            If Not dsdSheetItem Is Nothing Then
                                brefList = CType(dsdSheetItem.XTagObject, List(Of BrefData))
                            End If
                        End If
                    End If
                    If Not brefList Is Nothing Then
                        _drawingObjectCount += 1
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Toolbox.MessageBoxX.Show(ex.Message, True, False, False)
            End Try
        Next
        ' A zero count shows NoItemsSelected instead of a number.
        If _drawingObjectCount = 0 Then
            LbDesc.Text = Resources.LabelStrings.NoItemsSelected
            Exit Sub
        End If
        If ChPlotTitleBlock.Checked Then
            LbDesc.Text = _drawingObjectCount.ToString & Resources.LabelStrings.TitleBlockCountSuffix
        Else
            LbDesc.Text = _drawingObjectCount.ToString & Resources.LabelStrings.SheetCountSuffix
        End If
    End Sub

    ''' <summary>
    ''' Sets the context menu items as the menu opens. With no selection all three are disabled.
    ''' Remove is enabled only for root nodes, and open folder is enabled for any selection. Open
    ''' drawing stays enabled for a sheet, drawing file, drawing object, DSD sheet or list of DSD
    ''' sheets, and is disabled for any other tag, such as a sheet set, subset or folder.
    ''' </summary>
    Private Sub UpdateMenuState(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TreeContextMenu.Opening
        Dim selectedNode As TreeNode = DstTreeView.SelectedNode
        If selectedNode Is Nothing Then
            OpenDrawingFolderMenuItem.Enabled = False
            OpenDrawingMenuItem.Enabled = False
            RemoveSelectedMenuItem.Enabled = False
            Exit Sub
        End If
        RemoveSelectedMenuItem.Enabled = selectedNode.Parent Is Nothing
        OpenDrawingFolderMenuItem.Enabled = True

        OpenDrawingMenuItem.Enabled = True
        If Not TryCast(selectedNode.Tag, AutoCAD_SheetSet.Sheet) Is Nothing OrElse Not TryCast(selectedNode.Tag, AutoCAD_Select.DrawingFile) Is Nothing _
            OrElse Not TryCast(selectedNode.Tag, DrawingObject) Is Nothing OrElse Not TryCast(selectedNode.Tag, AutoCAD_SheetSet.dsdSheet) Is Nothing Then
            Exit Sub
        End If
        If TryCast(selectedNode.Tag, List(Of AutoCAD_SheetSet.dsdSheet)) Is Nothing Then
            OpenDrawingMenuItem.Enabled = False
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Maps the selected node's Tag to a folder. For a sheet set or subset it uses the owning sheet
    ''' set file's folder; for a drawing folder, that folder's path; for a DSD set, the DSD file's
    ''' folder. For a sheet, drawing file, drawing object, DSD sheet, or a DSD sheet list (using its
    ''' first sheet), it uses the drawing's folder. An unrecognized tag leaves the Blank value,
    ''' which leads to the not-found message.
    ''' </summary>
    Private Sub OnOpenDrawingFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDrawingFolderMenuItem.Click
        Dim dwgdirectory = Resources.LabelStrings.Blank
        Dim selectedNode As TreeNode = DstTreeView.SelectedNode
        If Not selectedNode Is Nothing Then
            Dim mSheetSet As AutoCAD_SheetSet.SheetSet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.SheetSet)
            If Not mSheetSet Is Nothing Then
                dwgdirectory = System.IO.Path.GetDirectoryName(mSheetSet.Path)
            Else
                Dim mSubSet As AutoCAD_SheetSet.SubSet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.SubSet)
                If Not mSubSet Is Nothing Then
                    mSheetSet = mSubSet.Owner
                    dwgdirectory = System.IO.Path.GetDirectoryName(mSheetSet.Path)
                Else
                    Dim mDwgFolder As AutoCAD_Select.DrawingFolder = TryCast(selectedNode.Tag, AutoCAD_Select.DrawingFolder)
                    If Not mDwgFolder Is Nothing Then
                        dwgdirectory = mDwgFolder.Path
                    Else
                        Dim mdsd As AutoCAD_SheetSet.dsdSet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.dsdSet)
                        If Not mdsd Is Nothing Then
                            dwgdirectory = System.IO.Path.GetDirectoryName(mdsd.Path)
                        Else
                            Dim mShet As AutoCAD_SheetSet.Sheet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.Sheet)
                            If Not mShet Is Nothing Then
                                dwgdirectory = System.IO.Path.GetDirectoryName(mShet.FoundFilePath(True))
                            Else
                                Dim drawingFile As AutoCAD_Select.DrawingFile = TryCast(selectedNode.Tag, AutoCAD_Select.DrawingFile)
                                If Not drawingFile Is Nothing Then
                                    dwgdirectory = System.IO.Path.GetDirectoryName(drawingFile.Path)
                                Else
                                    Dim drawingObject As AutoCAD_Select.DrawingObject = TryCast(selectedNode.Tag, AutoCAD_Select.DrawingObject)
                                    If Not drawingObject Is Nothing Then
                                        drawingFile = drawingObject.Parent
                                        dwgdirectory = System.IO.Path.GetDirectoryName(drawingFile.Path)
                                    Else
                                        Dim cdsheet As AutoCAD_SheetSet.dsdSheet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.dsdSheet)
                                        If Not cdsheet Is Nothing Then
                                            dwgdirectory = System.IO.Path.GetDirectoryName(cdsheet.Path)
                                        Else
                                            Dim dssheetlist As List(Of AutoCAD_SheetSet.dsdSheet) = TryCast(selectedNode.Tag, List(Of AutoCAD_SheetSet.dsdSheet))
                                            If Not dssheetlist Is Nothing Then
                                                ' The list must hold at least one sheet; its first
                                                ' sheet stands in for the whole group.
                                                cdsheet = dssheetlist(0)
                                                dwgdirectory = System.IO.Path.GetDirectoryName(cdsheet.Path)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If Not dwgdirectory = Resources.LabelStrings.Blank AndAlso System.IO.Directory.Exists(dwgdirectory) Then
            Dim startInfo As New ProcessStartInfo()
            startInfo.FileName = dwgdirectory
            ' UseShellExecute lets the shell open a directory path, which Process.Start could not
            ' run as a program.
            startInfo.UseShellExecute = True
            System.Diagnostics.Process.Start(startInfo)
            Exit Sub
        End If
        AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.FolderNotFoundPrefix & dwgdirectory & Resources.LabelStrings.FolderNotFoundSuffix)
    End Sub

    ''' <summary>
    ''' Sets every root node to the opposite of the first root node's check state. For example, if
    ''' the first root is checked, all roots become unchecked.
    ''' </summary>
    Private Sub OnToggleAllCheckedClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckUncheckAllMenuItem.Click
        If DstTreeView.Nodes.Count = 0 Then Exit Sub
        Dim mNewCheck As Boolean = Not DstTreeView.Nodes(0).Checked
        Dim mDidnothing As Boolean
        If mNewCheck Then
            ' we need to make sure all drawings are loaded - or we only check the
            '   ones that are loaded.
            TreeviewAcadSelect.LoadAllDrawings(mDidnothing)
        End If
        ' mDidnothing is set only by LoadAllDrawings, and that is called only when checking. So
        ' unchecking always applies, while checking is skipped when the load reports it did
        ' nothing.
        If Not mDidnothing Then
            For Each q As TreeNode In DstTreeView.Nodes
                q.Checked = mNewCheck
            Next
        End If

    End Sub

    Private Sub RefreshTree()
        OnDrawingsLoaded()
    End Sub

    ''' <summary>
    ''' Resolves the selected node's Tag to a drawing file, using the same order of drawing types as
    ''' the folder handler. It then gets the document from AutoCAD_API.GetOrOpenDocument and makes
    ''' it the active document. A missing file shows its path; any other exception, including an
    ''' empty DSD sheet list, is shown as an open error.
    ''' </summary>
    Private Sub OnOpenSelectedDrawingClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDrawingMenuItem.Click
        Dim dwgsheetname As String = Resources.LabelStrings.Blank
        Dim selectedNode As TreeNode = DstTreeView.SelectedNode
        If Not selectedNode Is Nothing Then
            Try
                Dim thissheetssheet As AutoCAD_SheetSet.Sheet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.Sheet)
                If Not thissheetssheet Is Nothing Then
                    dwgsheetname = thissheetssheet.FoundFilePath(True)
                Else
                    Dim drawingFile As AutoCAD_Select.DrawingFile = TryCast(selectedNode.Tag, AutoCAD_Select.DrawingFile)
                    If Not drawingFile Is Nothing Then
                        dwgsheetname = drawingFile.Path
                    Else
                        Dim drawingObject As AutoCAD_Select.DrawingObject = TryCast(selectedNode.Tag, AutoCAD_Select.DrawingObject)
                        If Not drawingObject Is Nothing Then
                            drawingFile = drawingObject.Parent
                            dwgsheetname = drawingFile.Path
                        Else
                            Dim cdsheet As AutoCAD_SheetSet.dsdSheet = TryCast(selectedNode.Tag, AutoCAD_SheetSet.dsdSheet)
                            If Not cdsheet Is Nothing Then
                                dwgsheetname = cdsheet.Path
                            Else
                                Dim dssheetlist As List(Of AutoCAD_SheetSet.dsdSheet) = TryCast(selectedNode.Tag, List(Of AutoCAD_SheetSet.dsdSheet))
                                If Not dssheetlist Is Nothing Then
                                    cdsheet = dssheetlist(0)
                                    dwgsheetname = cdsheet.Path
                                End If
                            End If
                        End If
                    End If
                End If

                If Not IO.File.Exists(dwgsheetname) Then
                    AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.FileNotFound & dwgsheetname)
                    Exit Sub
                End If
                Dim doc As AcadDocument = AutoCAD_API.GetOrOpenDocument(dwgsheetname, False, False, False, Resources.LabelStrings.Blank)

                ' Assigning MdiActiveDocument switches the host's active drawing to the opened
                ' document.
                AcadApplication.DocumentManager.MdiActiveDocument = doc

            Catch ex As System.Exception
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.OpenDrawingError & ex.Message)

            End Try
        End If
    End Sub

End Class
End Namespace
