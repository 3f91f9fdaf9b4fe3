' Builds the field list and formula editor for naming published PDF/DWF files, fills the property
' list from the selected sheet-set sheet, drawing layout object or DSD sheet, and resolves a
' naming template into a file name by replacing bracketed field names with those properties.
' CollectProperties is the single source of field/value pairs: PopulateList shows them as
' clickable rows, and ApplyPropertiesToTemplate uses them for substitution before SanitizeFileName
' validates the result. The block-reference data each object carries in XTagObject is loaded
' beforehand, either by LoadAllItemsWithProgress or by the DrawingObject rows that
' CollectDrawingObjects creates for each matching title block. The _reloadPending,
' _drawingObjectCount and _isPublishing fields coordinate reloads triggered by the title-block
' name box and the source checkbox.
#Region "Imports"

Imports System.IO
Imports AutoCAD_SheetSet
Imports FENROTOR.JTBAPI
Imports BrimeBex.AutoCAD_Select
Imports BrimeBex.FENROTORSheet
Imports BrimeBex.Paths
Imports ScheduleTablesCommon
Imports Toolbox

#End Region

Namespace BrimeBex
Partial Public Class frmDSTPublish
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

    ''' <summary>
    ''' Rebuilds the shared _fieldTextBox around FormulaTextBox; the fixed fields come first,
    ''' followed by the date formats.
    ''' </summary>
    Private Sub CreateFieldTextBox()
        Try
            Dim firstFields As New List(Of String)
            Dim savedFormulas As New List(Of String)
            firstFields.AddRange(
                {CurDrwFileNameField,
                CurDrwFilePathField,
                CurDrwNameField,
                CurDrwPathField,
                PDFPathField,
                PDFFileNameField,
                LayoutNameField,
                SheetSetNameField,
                SheetSetPathField,
                Commons1.ProjectNumberField,
                Commons1.ProjectNameField,
                Commons1.ProjectPhaseField,
                Commons1.ProjectMilestoneField,
                modFenrotorDwgSheet.SheetTitleField,
                modFenrotorDwgSheet.SheetNumberField}
                )

            ' On first creation, saved formulas are read from settings; on later calls they are
            ' taken from the old instance before it is disposed, so edits made during the session
            ' survive the rebuild.
            If _fieldTextBox Is Nothing Then
                savedFormulas = New List(Of String)
                If My.Settings.SavedFormulas <> EmptyString Then
                    ' StringSplitOptions.None keeps empty entries, so two adjacent delimiters
                    ' produce an empty saved formula.
                    savedFormulas.AddRange(My.Settings.SavedFormulas.Split(New String() {SavedExcludedDrawingsDelimeter}, StringSplitOptions.None))
                End If
            Else
                savedFormulas = _fieldTextBox.mSavedTexts
                _fieldTextBox.Dispose()
            End If

            firstFields.AddRange(_dateFormats)

            _fieldTextBox = New FieldTextBox(
                FormulaTextBox,
                CmnuFormula,
                firstFields,
                savedFormulas,
                False)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True for separator rows (empty key) and for header keys that start with the opening bracket
    ''' and end with the closing bracket; such keys are never substituted into templates.
    ''' </summary>
    Private Function IsSpecialKey(fieldName As String) As Boolean
        If (fieldName = EmptyString OrElse
            (fieldName.StartsWith(BracketOpeningField) AndAlso fieldName.EndsWith(BracketClosingField))
             ) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds one row to the property list; any row that is added hides the overlay label.
    ''' </summary>
    Private Sub AddListRow(settingsName As String, filePath As String)
        Dim newitem As ListViewItem
        newitem = TxProperties.Items.Add(settingsName)
        LblPropertyGridOverlay.Visible = False
        ' Special rows get no value sub-item, so they have a single sub-item and GetItemAtCursor
        ' never returns them as clickable.
        If IsSpecialKey(settingsName) Then
            newitem.BackColor = Color.Yellow
            Exit Sub
        Else
            If filePath Is Nothing Then filePath = EmptyString
            newitem.SubItems.Add(filePath)
            newitem.Font = New Font(newitem.Font.FontFamily, newitem.Font.Size, FontStyle.Underline)
            newitem.SubItems.Item(0).ForeColor = Color.ForestGreen
            newitem.SubItems.Item(1).ForeColor = Color.Black

            ' Without this, the per-sub-item colours set above would be overridden by the item
            ' style.
            newitem.UseItemStyleForSubItems = False
        End If
        ' Each real field shown in the list is also offered as a wildcard in the formula editor.
        If _fieldTextBox Is Nothing = False Then
            _fieldTextBox.AddFieldWildcardIfNotExist(settingsName)
        End If
    End Sub

    ''' <summary>
    ''' Refills the property list for the selected object; it is skipped while publishing so the
    ''' list is not rebuilt mid-run.
    ''' </summary>
    Private Sub PopulateList(selectedObject As Object)
        If _isPublishing Then Exit Sub

        TxProperties.FullRowSelect = True
        Dim properties As New List(Of KeyValuePair(Of String, String))
        properties = CollectProperties(selectedObject)

        TxProperties.Items.Clear()

        For Each item In properties
            AddListRow(item.Key, item.Value)
        Next
        ' Lets the formula editor re-evaluate its text against the newly registered fields.
        If _fieldTextBox Is Nothing = False Then
            _fieldTextBox.UpdateTextChanged()
        End If
    End Sub

    ''' <summary>
    ''' Returns ordered key/value pairs for a Sheet, DrawingObject or dsdSheet; any other object
    ''' yields only the library header and the date entries. Keys with EmptyString and a Nothing
    ''' value act as blank separator rows in the list.
    ''' </summary>
    Private Function CollectProperties(selectedObject As Object) As List(Of KeyValuePair(Of String, String))
        Dim properties As New List(Of KeyValuePair(Of String, String))

        Dim sheet = TryCast(selectedObject, AutoCAD_SheetSet.Sheet)
        Dim drawingItem = TryCast(selectedObject, DrawingObject)
        Dim dsdSheetItem = TryCast(selectedObject, dsdSheet)
        If sheet IsNot Nothing Then
            Dim ssSubset = sheet.Parent
            Dim sheetSet = sheet.Owner
            ' A subset with no parent of its own is treated as the top level, so the sheet-set
            ' name field below becomes empty.
            If ssSubset.Parent Is Nothing Then ssSubset = Nothing

            'from sheet
            properties.Add(New KeyValuePair(Of String, String)(CurDrwNameField, sheet.Owner.Name))
            properties.Add(New KeyValuePair(Of String, String)(SheetSetNameField, IIf(ssSubset Is Nothing, EmptyString, sheet.Parent.Name)))
            ' The same found path supplies both the full drawing path and, without its extension,
            ' the drawing file name.
            properties.Add(New KeyValuePair(Of String, String)(CurDrwPathField, sheet.FoundFilePath(True)))
            properties.Add(New KeyValuePair(Of String, String)(CurDrwFileNameField, IO.Path.GetFileNameWithoutExtension(sheet.FoundFilePath(True))))
            properties.Add(New KeyValuePair(Of String, String)(LayoutNameField, sheet.LayoutName))
            properties.Add(New KeyValuePair(Of String, String)(EmptyString, Nothing))

            properties.Add(New KeyValuePair(Of String, String)(Commons1.ProjectNumberField, sheetSet.ProjectNumber))
            properties.Add(New KeyValuePair(Of String, String)(Commons1.ProjectNameField, sheetSet.ProjectName))
            properties.Add(New KeyValuePair(Of String, String)(Commons1.ProjectPhaseField, sheetSet.ProjectPhase))
            properties.Add(New KeyValuePair(Of String, String)(Commons1.ProjectMilestoneField, sheetSet.ProjectMilestone))
            properties.Add(New KeyValuePair(Of String, String)(EmptyString, Nothing))

            properties.Add(New KeyValuePair(Of String, String)(modFenrotorDwgSheet.SheetTitleField, sheet.Title))
            properties.Add(New KeyValuePair(Of String, String)(modFenrotorDwgSheet.SheetNumberField, sheet.Number))
            properties.Add(New KeyValuePair(Of String, String)(SheetDescriptionField, sheet.Description))
            properties.Add(New KeyValuePair(Of String, String)(CurrentRevisionField, sheet.Revision))
            properties.Add(New KeyValuePair(Of String, String)(CurrentRevisionDateField, sheet.RevisionDate))
            properties.Add(New KeyValuePair(Of String, String)(SheetPurposeField, sheet.Purpose))
            properties.Add(New KeyValuePair(Of String, String)(SheetCategoryField, sheet.Category))

            ' XTagObject is expected to hold the List(Of BrefData) set by
            ' LoadAllItemsWithProgress; if it holds anything else, no attribute rows are added.
            Dim thisBrefData = TryCast(sheet.XTagObject, List(Of BrefData))
            AddAttributeProperties(thisBrefData, properties)

            ' Header rows carry a Nothing value; the custom sheet and sheet-set properties follow
            ' their own headers in dictionary order.
            properties.Add(New KeyValuePair(Of String, String)(SheetCustomPropsHeaderField, Nothing)) 'separate it from other fields
            For Each customProperty In sheet.SheetCustomProps.Values
                properties.Add(New KeyValuePair(Of String, String)(customProperty.propName, customProperty.propValue))
            Next
            properties.Add(New KeyValuePair(Of String, String)(SheetSetCustomPropsHeaderField, Nothing))
            For Each customProperty In sheetSet.SheetSetCustomProps.Values
                properties.Add(New KeyValuePair(Of String, String)(customProperty.propName, customProperty.propValue))
            Next
        ElseIf drawingItem IsNot Nothing Then
            ' Folder name of the drawing's directory, e.g. a path ending in \Proj\Dwg\A.dwg gives
            ' "Dwg".
            Dim drwfilename = IO.Path.GetFileName(IO.Path.GetDirectoryName(drawingItem.Parent.Path))
            properties.Add(New KeyValuePair(Of String, String)(CurDrwPathField, drawingItem.Parent.Path))
            properties.Add(New KeyValuePair(Of String, String)(CurDrwFileNameField, IO.Path.GetFileNameWithoutExtension(drawingItem.Parent.Path)))
            properties.Add(New KeyValuePair(Of String, String)(DwgFolderNameField, drwfilename))

            Dim dummy As String = EmptyString
            ' The title-block name output is not needed here, so it goes into a throwaway
            ' variable.
            Dim layoutName = pGetLayoutName(drawingItem, dummy)

            'from drawingItem
            properties.Add(New KeyValuePair(Of String, String)(LayoutNameField, layoutName))

            ' Objects built by CollectDrawingObjects hold a single BrefData, while those loaded by
            ' LoadAllItemsWithProgress hold a list; both are normalised to a list.
            Dim thisBrefData = TryCast(drawingItem.XTagObject, List(Of BrefData))
            If thisBrefData Is Nothing Then
                Dim singleBrefData = TryCast(drawingItem.XTagObject, BrefData)
                If singleBrefData IsNot Nothing Then
                    thisBrefData = New List(Of BrefData)
                    thisBrefData.Add(singleBrefData)
                End If
            End If
            AddAttributeProperties(thisBrefData, properties)
        ElseIf dsdSheetItem IsNot Nothing Then
            Dim drwfilename = IO.Path.GetFileName(IO.Path.GetDirectoryName(dsdSheetItem.Path))
            properties.Add(New KeyValuePair(Of String, String)(CurDrwPathField, dsdSheetItem.Path))
            properties.Add(New KeyValuePair(Of String, String)(CurDrwFileNameField, IO.Path.GetFileNameWithoutExtension(dsdSheetItem.Path)))
            properties.Add(New KeyValuePair(Of String, String)(DwgFolderNameField, drwfilename))
            properties.Add(New KeyValuePair(Of String, String)(LayoutNameField, dsdSheetItem.Name))

            Dim thisBrefData = TryCast(dsdSheetItem.XTagObject, List(Of BrefData))
            AddAttributeProperties(thisBrefData, properties)
        End If

        properties.Add(New KeyValuePair(Of String, String)(LibraryItemsField, Nothing))

        ' Each date format string is itself the key and today's date formatted with it is the
        ' value, so a template field naming a format is replaced with the current date.
        Dim curDate As Date = Date.Today
        For Each fileDate In _dateFormats
            properties.Add(New KeyValuePair(Of String, String)(fileDate, curDate.ToString(fileDate)))
        Next

        Return properties
    End Function

    ''' <summary>
    ''' Appends a separator, an attributes header and one row per attribute of the first block
    ''' reference only; additional references in the list are ignored.
    ''' </summary>
    Private Sub AddAttributeProperties(thisBrefData As List(Of BrefData),
                                          properties As List(Of KeyValuePair(Of String, String)))
        If thisBrefData Is Nothing OrElse thisBrefData.Count = 0 Then Exit Sub
        Dim bdef As BrefData = thisBrefData(0)
        properties.Add(New KeyValuePair(Of String, String)(EmptyString, Nothing))
        properties.Add(New KeyValuePair(Of String, String)(AttributesHeaderField, Nothing)) 'separate it from other fields
        For Each onetag As AttData In bdef
            'skip the position/dyn prop
            If onetag.IsPositionOrDynProp Then Continue For

            'add FieldName / value
            properties.Add(New KeyValuePair(Of String, String)(onetag.TagFull, onetag.Value))
        Next
    End Sub

    ''' <summary>
    ''' Shared helper that gives the layout name for any of the three object types and, for a
    ''' title-block DrawingObject, also returns the title-block name through titleblockname.
    ''' </summary>
    Shared Function pGetLayoutName(sheet As Object, ByRef titleblockname As String, Optional mDwg As AcadDrawing = Nothing) As String
        Dim layoutName As String = EmptyString
        Dim sheetItem = TryCast(sheet, AutoCAD_SheetSet.Sheet)
        Dim dsdSheetItem = TryCast(sheet, dsdSheet)
        Dim drwObject = TryCast(sheet, DrawingObject)
        If sheetItem IsNot Nothing Then
            ' When an open drawing is supplied, the layout actually found in it takes precedence;
            ' the stored LayoutName is only a fallback when none is found.
            If mDwg Is Nothing = False Then
                AutoCAD_Select.Commons.FindLayout(sheetItem, mDwg)
                layoutName = sheetItem.FoundLayoutName
            End If
            If layoutName = EmptyString Then layoutName = sheetItem.LayoutName
        ElseIf dsdSheetItem IsNot Nothing Then
            layoutName = dsdSheetItem.Name
        ElseIf drwObject IsNot Nothing Then
            layoutName = drwObject.Name
            Dim indexDebug = layoutName.IndexOf(DebugSign)
            ' Objects whose Desc is _tbName were named "layout + separator + block name" by
            ' CollectDrawingObjects; the name is split at DebugSign, e.g. with the sign at index
            ' 7, characters 0-6 become the layout and the rest after it the title block.
            If drwObject.Desc = _tbName Then
                titleblockname = layoutName.Substring(indexDebug + 1).Trim()
                layoutName = layoutName.Substring(0, indexDebug).Trim
            End If
        End If
        Return layoutName
    End Function

    ''' <summary>
    ''' With an empty template the default name is the drawing file name, the separator and the
    ''' layout name; otherwise the template is filled from the object's properties.
    ''' </summary>
    Private Function ResolveDrawingObjectName(drwObject As DrawingObject, ByVal strLyt As String, ByRef blnError As Boolean) As String
        Dim dwgName As String = Path.GetFileNameWithoutExtension(drwObject.Parent.Name)
        ' A literal is passed for the ByRef title-block argument, so that output is discarded.
        Dim layoutName = pGetLayoutName(drwObject, "")
        If strLyt = EmptyString Then
            strLyt = dwgName & CurDrwNameFieldSeparator & layoutName
            SanitizeFileName(strLyt, blnError)
        Else
            strLyt = ApplyPropertiesToTemplate(drwObject, strLyt, blnError)
        End If

        Return strLyt
    End Function

    ''' <summary>
    ''' Upper-cases only the characters that follow an opening bracket up to and including the
    ''' closing bracket; text outside brackets is copied unchanged, so a field written as "title" in
    ''' brackets becomes "TITLE" in the same brackets.
    ''' </summary>
    Private Function UpperCaseFieldNames(ByVal strLyt As String) As Object
        Dim strNewLyt As String
        Dim chrC As Char
        Dim blnUC As Boolean

        strNewLyt = EmptyString
        For Each chrC In strLyt.ToArray
            If blnUC Then
                strNewLyt = strNewLyt & chrC.ToString.ToUpper
            Else
                strNewLyt = strNewLyt & chrC
            End If
            ' The flag is switched after the character is appended, so the opening bracket itself
            ' is copied as-is and the closing bracket is the last upper-cased character.
            If chrC = BracketOpeningField Then
                blnUC = True
            ElseIf chrC = BracketClosingField Then
                blnUC = False
            End If
        Next

        Return strNewLyt
    End Function

    ''' <summary>
    ''' Default name for a DSD sheet is its drawing file name, the separator and the sheet name.
    ''' </summary>
    Private Function ResolveDsdSheetName(dsdSheetItem As dsdSheet, ByVal strLyt As String, ByRef blnError As Boolean) As String
        Dim dwgName As String = Path.GetFileNameWithoutExtension(dsdSheetItem.DrawingName)

        If strLyt = EmptyString Then
            strLyt = dwgName & CurDrwNameFieldSeparator & dsdSheetItem.Name
            SanitizeFileName(strLyt, blnError)
        Else
            strLyt = ApplyPropertiesToTemplate(dsdSheetItem, strLyt, blnError)
        End If

        Return strLyt
    End Function

    ''' <summary>
    ''' Default name is "Number + separator + Title", or just the title when the sheet has no
    ''' number.
    ''' </summary>
    Private Function ResolveSheetName(ssSheet As Sheet, ByVal strLyt As String, ByRef blnError As Boolean) As String
        If strLyt = EmptyString Then
            If ssSheet.Number = EmptyString Then
                strLyt = ssSheet.Title
            Else
                strLyt = ssSheet.Number & CurDrwNameFieldSeparator & ssSheet.Title
            End If
            SanitizeFileName(strLyt, blnError)
        Else
            strLyt = ApplyPropertiesToTemplate(ssSheet, strLyt, blnError)
        End If

        Return strLyt
    End Function

    ''' <summary>
    ''' Substitutes every non-special property into the template, then sanitises and validates the
    ''' result; blnError reports an invalid file name.
    ''' </summary>
    Private Function ApplyPropertiesToTemplate(ByVal sheetObject As Object, ByVal strLyt As String, ByRef blnError As Boolean) As String
        ' Field names in the template are upper-cased first, so the second Replace using
        ' Key.ToUpper matches them even when the user typed a different case.
        strLyt = CStr(UpperCaseFieldNames(strLyt))
        Dim saveItems = CollectProperties(sheetObject)

        For Each saveItem In saveItems
            If IsSpecialKey(saveItem.Key) = False Then
                'replace fields with values
                strLyt = strLyt.Replace(BracketOpeningField & saveItem.Key & BracketClosingField, saveItem.Value)
                ' For these two keys, the upper-case bracket form is not tried; instead the PDF
                ' file-name placeholder receives their value, so whichever of them comes later in
                ' the list wins.
                If saveItem.Key = SheetSetNameField Or saveItem.Key = DwgFolderNameField Then
                    strLyt = strLyt.Replace(PDFFileNameVariablePlaceHolder, saveItem.Value)
                Else
                    strLyt = strLyt.Replace(BracketOpeningField & saveItem.Key.ToUpper & BracketClosingField, saveItem.Value)
                End If
            End If
        Next

        SanitizeFileName(strLyt, blnError)
        Return strLyt
    End Function

    ''' <summary>
    ''' Normalises the name in place and sets blnError when the folder + name + DWF extension is not
    ''' a valid file name.
    ''' </summary>
    Private Sub SanitizeFileName(ByRef strLyt As String, ByRef blnError As Boolean)
        ' Repeats until no occurrence remains, so runs of any length collapse; this only ends if
        ' CollapseReplaceText does not itself contain CollapseSearchText.
        While strLyt.IndexOf(CollapseSearchText, 0) >= 0
            strLyt = strLyt.Replace(CollapseSearchText, CollapseReplaceText)
        End While
        strLyt = strLyt.Replace(FirstReplacedText, ReplacementText)
        strLyt = strLyt.Replace(SecondReplacedText, ReplacementText)

        ' The check is made on the full path in the selected output folder, so path length and
        ' folder both affect blnError.
        Dim fullFileName As String = GetSelectedFolder() & Path.DirectorySeparatorChar & strLyt & Commons2.DwfExtension
        blnError = Not md_Commands.CheckValidFileName(fullFileName)
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over the name column of rows that carry a value sub-item;
    ''' InsertClickedField depends on this cursor state.
    ''' </summary>
    Private Sub UpdateCursor(sender As Object, e As MouseEventArgs) Handles TxProperties.MouseMove
        Dim item = GetItemAtCursor()
        If item Is Nothing Then
            TxProperties.Cursor = Cursors.Default
            Exit Sub
        End If

        If item.Text <> EmptyString AndAlso item.SubItems.Count = 2 Then
            TxProperties.Cursor = Cursors.Hand
        Else
            TxProperties.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Hit-tests in client coordinates and returns a row only when the pointer is in its first
    ''' column and not in the value column.
    ''' </summary>
    Private Function GetItemAtCursor() As ListViewItem
        Dim pos As Point = TxProperties.PointToClient(Cursor.Position)

        For Each item As ListViewItem In TxProperties.Items
            If item.SubItems.Count >= 2 AndAlso item.Bounds.Contains(pos) Then
                If item.SubItems(0).Bounds.Contains(pos) AndAlso Not item.SubItems(1).Bounds.Contains(pos) Then
                    Return item
                End If
            End If
        Next
        Return Nothing
    End Function

    Private Sub InsertClickedField(sender As Object, e As EventArgs) Handles TxProperties.Click
        ' The cursor set by UpdateCursor acts as the gate, so clicks on separators, headers or
        ' value cells do nothing.
        If TxProperties.Cursor <> Cursors.Hand Then Exit Sub
        Dim item = GetItemAtCursor()
        If item Is Nothing Then Exit Sub
        ' _fieldTextBox exists once OnDrawingsLoaded has run CreateFieldTextBox, which is what
        ' populates the list that can be clicked.
        _fieldTextBox.InsertFieldToTextBox(item.Text, True)
    End Sub

    Private Sub ShowContextMenu(sender As Object, e As EventArgs) Handles OpenButton.Click
        Dim mPosition As New Point
        mPosition = Control.MousePosition
        ' Opens the menu 5 pixels below the pointer so it does not cover the button under the
        ' cursor.
        mPosition.Offset(0, 5)
        OpenContextMenu.Show(mPosition)
    End Sub

    ''' <summary>
    ''' Does nothing until at least one drawing is loaded; then it enables publishing, resets the
    ''' property list to its overlay and rebuilds the field editor.
    ''' </summary>
    Private Sub OnDrawingsLoaded()
        If TreeviewAcadSelect.CountDrawings = 0 Then Exit Sub

        PublishButton.Enabled = True
        FormulaTextBox.Enabled = True
        TxProperties.Items.Clear()
        LblPropertyGridOverlay.Visible = True
        UpdateTreeNodeText(Nothing, Nothing)

        CreateFieldTextBox()

        DstTreeView.ContextMenuStrip = TreeContextMenu

    End Sub

    ''' <summary>
    ''' Walks every drawing object of each file that already has a tree node and asks for its node;
    ''' the returned nodes are not used here.
    ''' </summary>
    Private Sub RegisterAllNodes()
        For Each dwgFile As DrawingFile In TreeviewAcadSelect.AllDwgFiles
            If TreeviewAcadSelect.GetNodeFromObject(dwgFile) Is Nothing Then Continue For
            If dwgFile.DrawingObjects Is Nothing Then Continue For
            For Each dwgObject As DrawingObject In dwgFile.DrawingObjects
                TreeviewAcadSelect.GetNodeFromObject(dwgObject)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Expanding first loads every drawing so that children exist; if the user cancels that load,
    ''' the tree is left as it was.
    ''' </summary>
    Private Sub ExpandOrCollapseAll(sender As Object, e As EventArgs) Handles TsmExpandAll.Click, TsmCollapseAll.Click
        Dim node As TreeNode = DstTreeView.SelectedNode
        DstTreeView.SuspendLayout()
        Dim cancelled As Boolean = False
        If sender Is TsmExpandAll Then
            TreeviewAcadSelect.LoadAllDrawings(cancelled)
        End If
        If Not cancelled Then
            ' _expandingNodes is true only while the expand/collapse loop runs.
            _expandingNodes = True
            For Each node In DstTreeView.Nodes
                If sender Is TsmCollapseAll Then
                    node.Collapse(False)
                Else
                    node.ExpandAll()
                End If
            Next
            _expandingNodes = False
        End If
        DstTreeView.ResumeLayout()
        ' Refreshes the selection-dependent UI after the tree has changed shape.
        OnTreeNodeSelected(DstTreeView, Nothing)
    End Sub

    ''' <summary>
    ''' Switching between title-block and layout sources changes what the tree selects, so all
    ''' drawings are reloaded and the count is reset.
    ''' </summary>
    Private Sub OnSourceChanged(sender As Object, e As EventArgs) Handles ChPlotTitleBlock.CheckedChanged
        If _isPublishing Then Exit Sub

        'control the selection options
        If ChPlotTitleBlock.Checked Then
            TreeviewAcadSelect.selectOpts.ObjectTypeName = BrefTitleblockDynamicBlock
            TreeviewAcadSelect.selectOpts.ObjectImageKey = BrefTitleblockDynamicBlockKey
        Else
            TreeviewAcadSelect.selectOpts.ObjectTypeName = LayoutNameField
            TreeviewAcadSelect.selectOpts.ObjectImageKey = BrefTitleblockKey
        End If

        _reloadPending = True
        _drawingObjectCount = 0

        If TxTitleBlockName.Text <> EmptyString Then LbDesc.Text = PDFSettingsSourceChanged

        TreeviewAcadSelect.ReloadAllDrawings(_loadingTitle, Me)

        ' Passing True skips the second reload in title-block mode; in layout mode RefreshView
        ' loads the block data for every item.
        RefreshView(True)
        OnTreeNodeSelected(DstTreeView, Nothing)
    End Sub

    ''' <summary>
    ''' Any edit to the title-block name only marks a reload as pending; the reload itself waits for
    ''' Enter.
    ''' </summary>
    Private Sub MarkChanged(sender As Object, e As EventArgs) Handles TxTitleBlockName.TextChanged
        _reloadPending = True
    End Sub

    ''' <summary>
    ''' Updates the hint label, then refreshes only when the name has changed since the last refresh
    ''' and no publish is running.
    ''' </summary>
    Private Sub OnSearchTextChanged(sender As Object, e As EventArgs)
        If TxTitleBlockName.Text = EmptyString Then LbDesc.Text = PDFSettingsNoName Else LbDesc.Text = EmptyString

        If _isPublishing Then Exit Sub
        If _reloadPending Then
            TxTitleBlockName.Text = TxTitleBlockName.Text.Trim()
            RefreshView(False)
            UpdateTreeNodeText(PreviewFilenameCheckBox, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' In title-block mode the drawings are reloaded unless the caller already did so; in layout
    ''' mode block data is attached to every listed item. Both paths clear _reloadPending.
    ''' </summary>
    Private Sub RefreshView(Optional blnListChecked As Boolean = False)
        If ChPlotTitleBlock.Checked Then
            If blnListChecked = False Then
                _drawingObjectCount = 0
                If TxTitleBlockName.Text <> EmptyString Then LbDesc.Text = PDFSettingsFromSSName

                TreeviewAcadSelect.ReloadAllDrawings(_loadingTitle, Me)
            End If
        Else
            _drawingObjectCount = 0
            If TxTitleBlockName.Text <> EmptyString Then LbDesc.Text = PDFSettingsFromSheets
            LoadAllItemsWithProgress()
        End If
        OnTreeNodeSelected(DstTreeView, Nothing)
        _reloadPending = False
    End Sub

    Private Sub HandleEnterKey(sender As Object, e As KeyPressEventArgs) Handles TxTitleBlockName.KeyPress
        ' Enter commits the title-block name typed in the box.
        If e.KeyChar = vbCr Then
            OnSearchTextChanged(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads the open drawing's data filtered by the title-block name; with no name there is
    ''' nothing to match, so it returns.
    ''' </summary>
    Private Sub LoadDrawingFromDatabase(ByVal dwg As AcadDrawing)
        If TxTitleBlockName.Text = EmptyString Then Exit Sub

        DwgData.LoadDrawing(Commons1.ThisFileName(dwg.Database),
                            New String() {TxTitleBlockName.Text},
                            True, False, False, Nothing, dwg)
    End Sub

    ''' <summary>
    ''' Adds one DrawingObject per matching title-block reference found on a layout of the file, and
    ''' reports an open failure through errMsgCustLayout instead of adding anything.
    ''' </summary>
    Private Sub CollectDrawingObjects(ByVal dwgfile As DrawingFile, ByRef dwgobjectwithPDFBlock As List(Of DrawingObject), ByRef errMsgCustLayout As String)
        If Me.IsDisposed Then Exit Sub
        If TxTitleBlockName.Text = EmptyString Then Exit Sub

        Dim drawingData = LoadDwgData(dwgfile)

        If drawingData.errorOpen = True Then
            errMsgCustLayout = drawingData.errorOpenMsg
            Exit Sub
        End If

        Dim rowCnt As Integer
        For Each blockDef As BdefData In drawingData
            rowCnt += 1
            ' Only block definitions flagged as matched by the name filter produce objects.
            If blockDef.matched = False Then Continue For
            For Each blockRef As BrefData In blockDef
                If blockRef.layout.StartsWith(LayoutTagOpening) AndAlso
                    blockRef.layout.EndsWith(LayoutTagClosing) Then
                    ' The layout tag is stripped by dropping its first and last character.
                    Dim strLayoutName As String = blockRef.layout.Substring(1, blockRef.layout.Length - 2)

                    Dim rowDwgObject As New DrawingObject(strLayoutName & TitleBlockNameSeparator & blockDef.EffectiveName, dwgfile, 0)
                    dwgobjectwithPDFBlock.Add(rowDwgObject)

                    rowDwgObject.XTagObject = blockRef
                    ' Marking Desc with _tbName is what makes pGetLayoutName split the combined
                    ' name back into layout and title block.
                    rowDwgObject.Desc = _tbName
                    _drawingObjectCount += 1
                End If
            Next
        Next

        ' _drawingObjectCount accumulates across files, so the label shows the running total.
        LbDesc.Text = _drawingObjectCount.ToString & ProjectFieldSelectedFieldsParam
    End Sub

    ''' <summary>
    ''' Reads the drawing from disk with the title-block name as the only block filter.
    ''' </summary>
    Private Function LoadDwgData(ByVal dwgFile As DrawingFile) As DwgData
        LoadDwgData = DwgData.LoadDrawing(dwgFile.Path, New String() {TxTitleBlockName.Text}, True, False, False, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Loads matching block references for every tree item under a progress bar and stores them in
    ''' XTagObject, counting items that have at least one match.
    ''' </summary>
    Private Sub LoadAllItemsWithProgress()
        Dim dwgObjectCnt = 0
        Dim allobjects As Collection = TreeviewAcadSelect.AllItems(False)

        Toolbox.MessageBoxX.Lock(False)
        Toolbox.MessageBoxX.StartProgressionBarX(_loadingTitle, EmptyString, allobjects.Count, -1, -1, Me)

        For Each dwgObject In allobjects
            Try
                Dim brefList As List(Of BrefData) = Nothing
                Dim drwObject = TryCast(dwgObject, DrawingObject)
                If drwObject IsNot Nothing Then
                    ' XTagObject is cleared before loading so that an exception leaves Nothing
                    ' rather than stale data from an earlier load.
                    drwObject.XTagObject = Nothing
                    brefList = LoadMatchingBrefs(drwObject.Parent.Path, drwObject.Name)
                    drwObject.XTagObject = brefList
                Else
                    Dim drawingSheet = TryCast(dwgObject, AutoCAD_SheetSet.Sheet)
                    If drawingSheet IsNot Nothing Then
                        drawingSheet.XTagObject = Nothing
                        brefList = LoadMatchingBrefs(drawingSheet.FilePath, drawingSheet.LayoutName)
                        drawingSheet.XTagObject = brefList
                    Else
                        Dim dsdSheetItem = TryCast(dwgObject, dsdSheet)
                        If dsdSheetItem IsNot Nothing Then
                            dsdSheetItem.XTagObject = Nothing
                            brefList = LoadMatchingBrefs(dsdSheetItem.Path, dsdSheetItem.Name)
                            dsdSheetItem.XTagObject = brefList
                        End If
                    End If
                End If
                If brefList Is Nothing = False AndAlso brefList.Count > 0 Then dwgObjectCnt += 1
                Toolbox.MessageBoxX.NextStepForward(1, Nothing)

                ' Cancelling stops the loop, but the count and label still reflect the items
                ' processed so far.
                If Toolbox.MessageBoxX.mProgBar.CancelClicked Then Exit For
            Catch ex As System.Exception
                ' A failing item is reported and the loop moves on to the next one.
                Toolbox.MessageBoxX.Show(ex.Message, True, False, False)
            End Try

        Next

        _drawingObjectCount = dwgObjectCnt
        LbDesc.Text = _drawingObjectCount.ToString & ProjectFieldLoadedFieldsParam
        ' The progress bar is closed and the message box lock released after the loop, whether or
        ' not it was cancelled.
        Toolbox.MessageBoxX.CloseProgressBar()
        Toolbox.MessageBoxX.Release(Nothing)
    End Sub


End Class
End Namespace
