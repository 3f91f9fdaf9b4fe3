' Builds the publish form's plot setup and turns the checked entries of the drawing tree into plot
' requests. On load it wraps DstTreeView in the selection tree, binds the plot combo boxes to a
' PlotSettingUI helper and attaches the handlers. It also takes the output folder from the first
' loaded sheet set when that set has one. The page-setup source is picked in
' DwgForPageSetupComboBox: index 0 means the current drawing, and other entries are drawing paths
' that LoadSelectedDatabase opens and hands to the helper. The output folder list keeps three
' fixed choices at indexes 0 to 2, with user folders inserted from index 3; SetFolderPath and
' GetSelectedFolder translate between these and actual folders. GroupCheckedByPath and
' BuildPlotRequests walk the same checked items in tree order, and both draw output names from one
' shared used-name list so each name is unique across the whole selection.
Imports AutoCAD_SheetSet
Imports System.IO

Namespace BrimeBex
Partial Public Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' OnFormLoad creates it over DstTreeView. It is declared WithEvents so UpdateSelectionSummary
    ''' can handle its CheckedSelectionChanged event through a Handles clause.
    ''' </summary>
    Private WithEvents treeviewAcadSelect As AutoCAD_Select.AutoCADSelectTreeView

    Private Sub OnCloseClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AbortButton.Click
        Me.Close()
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If DesignMode = True Then
            Exit Sub
            'Do nothing if in Design Mode (avoid error from VS Designer opening the form)
        End If

        SubscribeDocumentEvents()
        lbDesc.Text = Resources.LabelStrings.DefaultText()
        lbDescPageSetups.Text = Resources.LabelStrings.DefaultText()

        ' These visibilities are fixed here whatever the saved settings are: merged PDF output is
        ' offered, and the plot stamp, background publishing and SHX options stay hidden.
        MergePdfCheckBox.Visible = True
        PlotStampCheckBox.Visible = False
        chPublishInBackground.Visible = False
        chPDFSHX.Visible = False
        OpenButton.Image = Toolbox.Icons.GetIcon(Toolbox.Icons.IconName.Batch)
        ' The activate button stays visible whenever the licence check returns anything other than
        ' the licensed status text.
        ActivateButton.Visible = _
            AddInBridge.LicenseStartup.License.Licensed(False, False, True) <> Resources.LabelStrings.LicensedStatus()

        ' The selector lists sheets with multi-select on, drops empty folders and duplicate
        ' entries, and has OpenDrawingLater set; its wildcard is the default text.
        Dim selDwgOpt As AutoCAD_Select.SelectDwgObjectOptions = New AutoCAD_Select.SelectDwgObjectOptions

        selDwgOpt.MultiSelect = True
        selDwgOpt.ObjectTypeName = Resources.LabelStrings.SheetDesc()
        selDwgOpt.ObjectImageKey = Resources.LabelStrings.SheetImageKey()

        selDwgOpt.ObjectNameWildCard = Resources.LabelStrings.DefaultText()
        selDwgOpt.NoEmptyFolder = True
        selDwgOpt.NoDuplication = True
        selDwgOpt.OpenDrawingLater = True

        ' The wrapper has to exist before the image list check below and before any of the
        ' AddHandler lines that reference treeviewAcadSelect.
        treeviewAcadSelect = New AutoCAD_Select.AutoCADSelectTreeView(DstTreeView, _
                                        selDwgOpt)
        ' The key is checked first so that loading the form again does not add a second image
        ' under the same key.
        If Not DstTreeView.ImageList.Images.ContainsKey(Resources.LabelStrings.SheetSubsetImageKey()) Then
            DstTreeView.ImageList.Images.Add(Resources.LabelStrings.SheetSubsetImageKey(), AddInBridge.Images.SheetSubsetIcon())
        End If
        ' The helper must exist before LoadSelectedDatabase runs, because that method passes every
        ' opened database to it through LoadDatabase.
        _plotSettingUi = New PlotSettingUI(PageSetupComboBox, _
                                            PlotterDescLabel, _
                                            PlotStyleComboBox, _
                                            PaperSizeComboBox, _
                                            PlottersComboBox)
        ' Any failure while reading the first sheet set is swallowed, so a tree without a sheet
        ' set simply keeps the default output folder choice.
        Try
            Dim ss As SheetSet = treeviewAcadSelect.SheetSets(0)
            If ss.OutputFolderPath <> Resources.LabelStrings.DefaultText() Then
                'if output path have been set in sheetset, then do not load default.
                SetFolderPath(ss.OutputFolderPath)
            End If
        Catch
        End Try

        ' GetCustomDrawingObjects and DrawingDataIsGoingToClose are raised by the DrawingFile type
        ' rather than by an instance, so these handlers receive the events for every drawing file
        ' the selector reads.
        AddHandler AutoCAD_Select.DrawingFile.GetCustomDrawingObjects, AddressOf CollectDrawingObjects
        InitializeDocument()

        ' This handler is attached before EnsureSelections runs. If the drawing combo still has
        ' index -1, the move to index 0 there raises OnPageSetupIndexChanged.
        AddHandler DwgForPageSetupComboBox.SelectedIndexChanged, AddressOf OnPageSetupIndexChanged
        AddHandler treeviewAcadSelect.DragDropped, AddressOf RefreshTree
        AddHandler treeviewAcadSelect.DrawingObjectAdded, AddressOf ProcessDrawingObject
        AddHandler treeviewAcadSelect.SheetSetAdded, AddressOf ProcessSheetSet
        AddHandler treeviewAcadSelect.DSDSetAdded, AddressOf ProcessDsdSet
        AddHandler AutoCAD_Select.DrawingFile.DrawingDataIsGoingToClose, AddressOf LoadDrawingFromDatabase

        Toolbox.MessageBoxX.Title = My.Application.Info.ProductName

        ' Each combo box that is filled but has no selection gets its first item. On an empty
        ' list, setting SelectedIndex to 0 would throw ArgumentOutOfRangeException, so the lists
        ' must be populated before this call.
        EnsureSelections()

        UpdateLispLabel()

        chStartUp.Checked = My.Settings.StartUpNewSession

        ' The static option is set before OnBrowseFolderClick can open the Ookii folder dialog.
        Ookii.Dialogs.VistaFolderBrowserDialog.skipsendkeys_tofix_setfilename_issue = True

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' open the sheetset that is associated with the current drawing
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSheetSetFromDatabase()
        ' With no current drawing there is no associated sheet set.
        Dim sheetSetFilePath As String = If(Commons1.ThisDatabase() Is Nothing, Resources.LabelStrings.DefaultText(), AutoCAD_Select.Commons.GetAssociatedSheetSetPath(Commons1.ThisDatabase(), Nothing))

        ' The default text marks the absence of an associated sheet set, and in that case nothing
        ' is shown.
        If sheetSetFilePath <> Resources.LabelStrings.DefaultText() Then
            If File.Exists(sheetSetFilePath) Then
                Try
                    ' OnDrawingsLoaded runs only when ShowSheetSet reports success. A thrown error
                    ' is reported in a message together with the sheet set path and is not
                    ' rethrown.
                    If treeviewAcadSelect.ShowSheetSet(sheetSetFilePath, Resources.LabelStrings.DefaultText(), True) Then
                        OnDrawingsLoaded()
                    End If
                Catch ex As Exception
                    AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgErrorOpeningSheetset() & ex.Message & Resources.LabelStrings.MsgErrorAssociatedSheetsetFile() & sheetSetFilePath)
                End Try
            Else
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgNoAssociatedSheetsetFile() & sheetSetFilePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Index 0 has a fixed meaning in two of these lists. In OutputFolderComboBox it is the current
    ''' drawing's folder, and in DwgForPageSetupComboBox it is the current drawing.
    ''' </summary>
    Private Sub EnsureSelections()
        If OutputFolderComboBox.SelectedIndex < 0 Then
            OutputFolderComboBox.SelectedIndex = 0
        End If
        If PlottersComboBox.SelectedIndex = -1 Then
            PlottersComboBox.SelectedIndex = 0
        End If
        If PaperSizeComboBox.SelectedIndex = -1 Then
            PaperSizeComboBox.SelectedIndex = 0
        End If
        If PlotStyleComboBox.SelectedIndex = -1 Then
            PlotStyleComboBox.SelectedIndex = 0
        End If
        If DwgForPageSetupComboBox.SelectedIndex < 0 Then
            DwgForPageSetupComboBox.SelectedIndex = 0
        End If
        If PageSetupComboBox.SelectedIndex < 0 Then
            PageSetupComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' load page setups, plot devices and paper sizes from the current drawing or from the selected drawing
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSelectedDatabase()
        ' Log lines are written only after _isInitialized is set, so the first load during form
        ' setup stays silent.
        If _isInitialized Then
            WriteLog(Resources.LabelStrings.MsgUpdatePlottingUI())
        End If

        Dim db As Autodesk.AutoCAD.DatabaseServices.Database
        ' With no open drawing, db stays Nothing and the label asks the user to open one. Nothing
        ' is still passed to LoadDatabase below.
        If DwgForPageSetupComboBox.SelectedIndex = 0 Then
            'Current Database
            db = Commons1.ThisDatabase()
            If db Is Nothing Then
                lbDescPageSetups.Text = Resources.LabelStrings.MsgThisOpenCurrentDrawing()
            Else
                lbDescPageSetups.Text = Resources.LabelStrings.DefaultText()
            End If

        Else

            ' Entries after index 0 hold full drawing paths, and the selected one is opened as a
            ' hidden database.
            Dim drawingPath As String = DwgForPageSetupComboBox.Text
            Try
                db = Commons1.OpenDwgAsHiddenDatabase(drawingPath, Nothing)
            Catch ex As Exception
                ' If the open fails, the plot controls are reset with a Nothing database and the
                ' method returns, so no style table check takes place.
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgOpenError() & DwgForPageSetupComboBox.Text)
                _plotSettingUi.LoadDatabase(Nothing)
                Exit Sub
            End Try
        End If
        If _isInitialized Then
            WriteLog(Resources.LabelStrings.MsgPlotSettingWillBeSet())
        End If

        _plotSettingUi.LoadDatabase(db)

        ' A plot style list with at most one item raises a warning. Plot.IsSTB on the loaded
        ' database decides which of the two messages is shown.
        If _plotSettingUi.cbCtbs.Items.Count <= 1 Then

            If Plot.IsSTB(db) Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgCustomTableIsNotSupportInSTB())

            Else
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgDontPlotToCTB())

            End If

        End If
        If _isInitialized Then
            WriteLog(Resources.LabelStrings.MsgPlotSettingHaveBeenSet())
        End If
    End Sub

    Private Sub OnBrowseDwgClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowsePageSetupsButton.Click
        Dim dlg As OpenFileDialog
        dlg = New OpenFileDialog()
        dlg.Filter = Resources.LabelStrings.DrawingFilesFilter()
        dlg.RestoreDirectory = True
        dlg.Title = Resources.LabelStrings.MsgSelectDrawings()

        ' Cancelling the dialog leaves both the list and the loaded page setups unchanged.
        If dlg.ShowDialog() = DialogResult.OK Then
            ApplyDrawingPath(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the page-setup drawing list most-recent-first below the fixed entry at index 0. For
    ''' example, with items [current, A, B], choosing B gives [current, B, A], and setting Text then
    ''' selects B.
    ''' </summary>
    Private Sub ApplyDrawingPath(ByVal drawingPath As String)
        ' The flag stays True while the list is rewritten and is cleared before
        ' LoadSelectedDatabase runs, which is called explicitly rather than left to the
        ' index-change event.
        _isPublishing = True
        If drawingPath = Resources.LabelStrings.DefaultText() Then
            DwgForPageSetupComboBox.SelectedIndex = 0
        Else
            ' Items.Contains compares exact strings, so the same path in different letter case is
            ' kept as a separate entry.
            If DwgForPageSetupComboBox.Items.Contains(drawingPath) Then
                DwgForPageSetupComboBox.Items.Remove(drawingPath)
            End If
            DwgForPageSetupComboBox.Items.Insert(1, drawingPath)
            DwgForPageSetupComboBox.Text = drawingPath
            ' Only a changed list is saved: choosing the current drawing, as a new project does
            ' before the saved list is read, leaves the setting alone.
            SavePageSetupPaths()
            My.Settings.Save()
        End If
        _isPublishing = False
        LoadSelectedDatabase()
    End Sub

    'select a folder or create a folder
    Private Sub OnBrowseFolderClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseOutFolderButton.Click
        ' GetSelectedFolder can return label text instead of a folder, for the fixed choices or
        ' when no drawing is open. Such text fails Directory.Exists, so the browser then opens
        ' without a start folder.
        Dim outputDir As String = GetSelectedFolder()
        Dim selectedDir As String
        If Directory.Exists(outputDir) Then
            selectedDir = Toolbox.Commons1.OokiiBrowseFolder(outputDir, _
                                           Resources.LabelStrings.DefaultText(), Resources.LabelStrings.DefaultText(), False)

        Else
            selectedDir = Toolbox.Commons1.OokiiBrowseFolder(Resources.LabelStrings.DefaultText(), _
                                           Resources.LabelStrings.DefaultText(), Resources.LabelStrings.DefaultText(), False)

        End If

        ' The browser returns the default text when nothing is chosen; otherwise the folder is
        ' added to the list and the list is saved to the settings.
        If selectedDir = Resources.LabelStrings.DefaultText() Then
            'nothing has been selected
        Else
            SetFolderPath(selectedDir)

            SaveOutputFolders()
            'save to program settings
            My.Settings.Save()
        End If

    End Sub

#Region "Get Drawings to be published from user inputs"

    ''' <summary>
    ''' The three fixed choices are rebuilt only when fewer than three items exist. Their order must
    ''' match the index checks in SetFolderPath and GetSelectedFolder: the current drawing folder at
    ''' 0, the sheet set output path at 1 and the third fixed choice at 2.
    ''' </summary>
    Private Sub PopulateFolderOptions()
        If OutputFolderComboBox.Items.Count < 3 Then
            OutputFolderComboBox.Items.Clear()
            OutputFolderComboBox.Items.Add(Resources.LabelStrings.CboSelectDwgSheetset())
            OutputFolderComboBox.Items.Add(Resources.LabelStrings.CboSelectDWGPL())
            OutputFolderComboBox.Items.Add(Resources.LabelStrings.CboInputOutputSheetset())
        End If
    End Sub

    ''' <summary>
    ''' select or add the output folder in the output folder list
    ''' </summary>
    ''' <param name="folderPath"></param>
    ''' <remarks></remarks>
    Private Sub SetFolderPath(ByVal folderPath As String)

        ' The caller's flag value is saved and restored rather than reset to False, so a caller
        ' that already set it keeps its value.
        Dim previousValue As Boolean = _isPublishing

        _isPublishing = True
        PopulateFolderOptions()

        ' The special texts select the fixed choices. Any other text becomes a user folder at
        ' index 3, the most recent first: with [fixed x3, X, Y], setting Y gives [fixed x3, Y, X].
        If folderPath = Resources.LabelStrings.TextCurrentDrawingFolder() Or folderPath = Resources.LabelStrings.DefaultText() Then
            OutputFolderComboBox.SelectedIndex = 0
        ElseIf folderPath = Resources.LabelStrings.TextSheetSetOutputPath() Then
            OutputFolderComboBox.SelectedIndex = 1
        ElseIf folderPath = Resources.LabelStrings.TextAnotherComputerPath() Then
            OutputFolderComboBox.SelectedIndex = 2
        Else
            If OutputFolderComboBox.Items.Contains(folderPath) Then
                OutputFolderComboBox.Items.Remove(folderPath)
            End If
            OutputFolderComboBox.Items.Insert(3, folderPath)   'insert value
            OutputFolderComboBox.Text = folderPath
        End If
        ' The tooltip is refreshed after every change, including changes to the fixed choices, so
        ' it always matches the combo text.
        _folderToolTip.SetToolTip(OutputFolderComboBox, OutputFolderComboBox.Text)

        _isPublishing = previousValue

    End Sub

#End Region

    Private Sub UpdateTreeNodeText(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewFilenameCheckBox.CheckedChanged
        Dim nodeList As Collection
        Dim count As Integer
        ' When called from another thread, the method calls itself again on the form's thread
        ' through Invoke. Only AutoCAD runtime exceptions from that call are caught.
        If PreviewFilenameCheckBox.InvokeRequired Then
            Try
                Me.Invoke(New AddInBridge.VoidCallback(Sub() UpdateTreeNodeText(Nothing, Nothing)))
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        ElseIf treeviewAcadSelect.CountDrawings() <> 0 Then
            DstTreeView.SuspendLayout()
            ' The formula is stored in upper case, but the names below are resolved from the text
            ' exactly as typed.
            _previewedFormula = FormulaTextBox.Text.ToUpper()
            nodeList = AllNodes(DstTreeView)
            count = 0
            ' The node's Tag decides its kind. Sheets, drawing objects and DSD sheets first get
            ' their plain name back, and that name is replaced by the resolved file name only
            ' while preview is on. Any other node keeps its text and is drawn black.
            For Each node As TreeNode In nodeList
                Dim sheetItem As Sheet = TryCast(node.Tag, Sheet)
                Dim drawingItem As AutoCAD_Select.DrawingObject = TryCast(node.Tag, AutoCAD_Select.DrawingObject)
                Dim dsdItem As dsdSheet = TryCast(node.Tag, dsdSheet)
                Dim hasError As Boolean = False
                node.ForeColor = Color.Black
                If sheetItem IsNot Nothing Then
                    node.Text = sheetItem.Title
                    If PreviewFilenameCheckBox.Checked Then
                        node.Text = ResolveSheetName(sheetItem, FormulaTextBox.Text, hasError)
                    End If
                    count += 1
                ElseIf drawingItem IsNot Nothing Then
                    node.Text = drawingItem.Name
                    If PreviewFilenameCheckBox.Checked Then
                        node.Text = ResolveDrawingObjectName(drawingItem, FormulaTextBox.Text, hasError)
                    End If
                    count += 1
                ElseIf dsdItem IsNot Nothing Then
                    node.Text = dsdItem.Name
                    If PreviewFilenameCheckBox.Checked Then
                        node.Text = ResolveDsdSheetName(dsdItem, FormulaTextBox.Text, hasError)
                    End If
                    count += 1
                End If
                ' A node turns red when the name resolver reports an error through hasError, so
                ' formula errors are visible before publishing.
                If hasError Then
                    node.ForeColor = Color.Red
                Else
                    node.ForeColor = Color.Black
                End If
            Next
            DstTreeView.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Lists the nodes depth-first, each parent before its children. For example, roots A and B,
    ''' with A holding A1 and A2 and A2 holding A2a, give A, A1, A2, A2a, B.
    ''' </summary>
    Public Function AllNodes(ByVal trv As TreeView) As Collection
        Dim result As New Collection
        For Each node As TreeNode In trv.Nodes
            result.Add(node)
            CollectNodes(node, result)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds the nodes to the collection passed in and returns that same collection, so the
    ''' recursive calls all fill one list.
    ''' </summary>
    Private Function CollectNodes(ByVal parentNode As TreeNode, ByRef nodeList As Collection) As Collection
        For Each node As TreeNode In parentNode.Nodes
            nodeList.Add(node)
            CollectNodes(node, nodeList)
        Next
        Return nodeList
    End Function

    ''' <summary>
    ''' _handlingTreeSelect is True while the properties list is being rebuilt for the selected
    ''' node.
    ''' </summary>
    Private Sub OnTreeNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DstTreeView.AfterSelect
        _handlingTreeSelect = True

        Dim item As Object
        Dim node As TreeNode = DstTreeView.SelectedNode
        If node Is Nothing Then
            txProperties.Items.Clear()
            Exit Sub
        Else
            item = AutoCAD_Select.Commons.GetItemFromNode(node)
            txProperties.Items.Clear()
            ' A node with no item ends the dialog. The message says either that no drawing is open
            ' or that a value has the wrong format, depending on whether a current database
            ' exists.
            If item Is Nothing Then
                If Commons1.ThisDatabase() Is Nothing Then
                    AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgPleaseOpenCurrentDrawing())
                Else
                    AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.MsgErrorIncorrectValueFormat())
                End If
                Me.Close()
                _handlingTreeSelect = False
                Exit Sub
            Else
                PopulateList(item)
            End If
        End If

        _handlingTreeSelect = False
    End Sub

    ''' <summary>
    ''' Returns either a real folder or a sentinel text. Index 0 gives the saved current drawing's
    ''' directory, the default text for an unsaved drawing, or the open-drawing text when no
    ''' document exists. Indexes 1 and 2 return their label texts. Any other index returns the combo
    ''' text as typed.
    ''' </summary>
    Private Function GetSelectedFolder() As String
        Dim value As String = OutputFolderComboBox.Text

        If OutputFolderComboBox.SelectedIndex = 0 Then
            If Commons1.ThisDocument() Is Nothing Then
                'current document doesn't exist
                Return Resources.LabelStrings.TextOpenCurrentDrawing()
            End If
            If File.Exists(Commons1.ThisDocument().Name) Then
                value = Path.GetDirectoryName(Commons1.ThisFileName(Nothing))
            Else
                value = Resources.LabelStrings.DefaultText()
            End If
        ElseIf OutputFolderComboBox.SelectedIndex = 1 Then
            Return Resources.LabelStrings.TextSheetSetOutputPath()
        ElseIf OutputFolderComboBox.SelectedIndex = 2 Then
            Return Resources.LabelStrings.TextAnotherComputerPath()
        End If
        Return value
    End Function

    ''' <summary>
    ''' Counts without resolving names. Three sheets checked in one drawing and two in another give
    ''' 5 sheets from 2 drawings in the button text.
    ''' </summary>
    Private Sub UpdateSelectionSummary() Handles treeviewAcadSelect.CheckedSelectionChanged
        Dim groups As List(Of KeyValuePair(Of String, List(Of Object))) = Nothing
        GroupCheckedByPath(groups, True, Nothing)
        Dim drawingCount As Integer = groups.Count
        Dim sheetCount As Integer = 0
        For Each group As KeyValuePair(Of String, List(Of Object)) In groups
            sheetCount += group.Value.Count
        Next
        If sheetCount = 0 Then
            PublishButton.Text = Resources.LabelStrings.TextNoSheetsSelected()
            _drawingPath = Resources.LabelStrings.DefaultText()
            PublishButton.Enabled = False
            Exit Sub
        End If
        PublishButton.Enabled = True
        ' _drawingPath becomes the path of the first group, which is the file of the first checked
        ' item in tree order.
        _drawingPath = groups.First().Key
        PublishButton.Text = Resources.LabelStrings.TextPublishPrefix() & sheetCount.ToString() & Resources.LabelStrings.TextPublishMiddle() & drawingCount.ToString() & Resources.LabelStrings.TextPublishSuffix()
    End Sub

    ''' <summary>
    ''' Groups the checked items by their source file path, compared case-sensitively. Items without
    ''' a path are left out of the groups but are still added to checkedItems. The list returned is
    ''' the same list assigned to groups.
    ''' </summary>
    Private Function GroupCheckedByPath(ByRef groups As List(Of KeyValuePair(Of String, List(Of Object))), _
                                        Optional ByVal countOnly As Boolean = True, _
                                        Optional ByVal checkedItems As List(Of Object) = Nothing) As Object
        groups = New List(Of KeyValuePair(Of String, List(Of Object)))
        Dim pair As KeyValuePair(Of String, List(Of Object))
        Dim objects As List(Of Object)
        Dim sheetItem As Sheet
        Dim drawingItem As AutoCAD_Select.DrawingObject
        Dim dsdItem As dsdSheet
        Dim node As TreeNode
        Dim filePath As String
        ' usedNames is shared by all groups, so MakeUniqueName sees every name in the selection.
        ' The tree order from AllItems decides which of two clashing names is met first.
        Dim allItems As Collection = treeviewAcadSelect.AllItems(False)
        Dim usedNames As New List(Of String)

        For Each item As Object In allItems
            node = AutoCAD_Select.Commons.GetNodeFromObject(item, DstTreeView.Nodes)
            If node IsNot Nothing AndAlso node.Checked Then
                sheetItem = TryCast(item, Sheet)
                drawingItem = TryCast(item, AutoCAD_Select.DrawingObject)
                dsdItem = TryCast(item, dsdSheet)
                filePath = Resources.LabelStrings.DefaultText()
                If sheetItem IsNot Nothing Then
                    filePath = sheetItem.FoundFilePath(True)
                ElseIf drawingItem IsNot Nothing Then
                    filePath = drawingItem.Parent.Path
                ElseIf dsdItem IsNot Nothing Then
                    filePath = dsdItem.Path
                End If
                If checkedItems IsNot Nothing Then
                    checkedItems.Add(item)
                End If
                If filePath <> Resources.LabelStrings.DefaultText() Then
                    objects = Nothing
                    ' The search does not stop at a match, but each key is added only once, so at
                    ' most one group can match.
                    For Each pair In groups
                        If pair.Key = filePath Then
                            objects = pair.Value
                        End If
                    Next
                    If objects Is Nothing Then
                        objects = New List(Of Object)
                        pair = New KeyValuePair(Of String, List(Of Object))(filePath, objects)
                        groups.Add(pair)
                    End If
                    ' When names are wanted, each item's resolved and de-duplicated output name is
                    ' stored in its Tag.
                    If Not countOnly Then
                        Dim fileName As String
                        Dim hasError As Boolean = False
                        If sheetItem IsNot Nothing Then
                            fileName = ResolveSheetName(sheetItem, FormulaTextBox.Text, hasError)
                            fileName = CStr(MakeUniqueName(fileName, usedNames))
                            sheetItem.Tag = fileName
                        ElseIf dsdItem IsNot Nothing Then
                            fileName = ResolveDsdSheetName(dsdItem, FormulaTextBox.Text, hasError)
                            fileName = CStr(MakeUniqueName(fileName, usedNames))
                            dsdItem.Tag = fileName
                        ElseIf drawingItem IsNot Nothing Then
                            fileName = ResolveDrawingObjectName(drawingItem, FormulaTextBox.Text, hasError)
                            fileName = CStr(MakeUniqueName(fileName, usedNames))
                            drawingItem.Tag = fileName
                        End If
                    End If
                    objects.Add(item)
                End If
            End If
        Next
        Return groups
    End Function

    ''' <summary>
    ''' Builds one clsRun2Core per source drawing, matching paths without regard to letter case.
    ''' Each checked item becomes a plotSheet with an output name that is unique across all
    ''' requests.
    ''' </summary>
    Private Function BuildPlotRequests(ByRef requests As List(Of clsRun2Core)) As Object
        requests = New List(Of clsRun2Core)
        Dim request As clsRun2Core = Nothing
        Dim sheets As List(Of plotSheet)
        Dim sheetItem As Sheet
        Dim drawingItem As AutoCAD_Select.DrawingObject
        Dim dsdItem As dsdSheet
        Dim node As TreeNode
        Dim filePath As String
        Dim allItems As Collection = treeviewAcadSelect.AllItems(False)
        Dim usedNames As New List(Of String)
        Dim id As Integer = 0

        For Each item As Object In allItems
            node = AutoCAD_Select.Commons.GetNodeFromObject(item, DstTreeView.Nodes)
            If node IsNot Nothing AndAlso node.Checked Then
                sheetItem = TryCast(item, Sheet)
                drawingItem = TryCast(item, AutoCAD_Select.DrawingObject)
                dsdItem = TryCast(item, dsdSheet)
                filePath = Resources.LabelStrings.DefaultText()
                Dim plotItem As New plotSheet
                ' IDs count every checked item from 1. An item without a file path is dropped
                ' after taking its number, which leaves a gap in the sequence.
                id += 1
                plotItem.ID = id
                If sheetItem IsNot Nothing Then
                    filePath = sheetItem.FoundFilePath(True)
                ElseIf drawingItem IsNot Nothing Then
                    filePath = drawingItem.Parent.Path
                ElseIf dsdItem IsNot Nothing Then
                    filePath = dsdItem.Path
                End If
                If filePath <> Resources.LabelStrings.DefaultText() Then
                    sheets = Nothing
                    ' The outer request variable serves as the loop variable. After a match and
                    ' Exit For, or after a new request is created, it refers to this item's
                    ' request, which the PDF and folder naming below reads through
                    ' request.drawingpath.
                    For Each request In requests
                        If request.drawingpath.ToLower() = filePath.ToLower() Then
                            sheets = request.sheets
                            Exit For
                        End If
                        sheets = Nothing
                    Next
                    If sheets Is Nothing Then
                        sheets = New List(Of plotSheet)
                        request = New clsRun2Core
                        requests.Add(request)
                        request.drawingpath = filePath
                        request.sheets = sheets
                    End If
                    Dim outputName As String = Resources.LabelStrings.DefaultText()
                    Dim hasError As Boolean = False
                    If sheetItem IsNot Nothing Then
                        outputName = ResolveSheetName(sheetItem, FormulaTextBox.Text, hasError)
                        outputName = CStr(MakeUniqueName(outputName, usedNames))
                        plotItem.layoutname = sheetItem.LayoutName
                        plotItem.layoutnamehandle = sheetItem.LayoutHandle
                    ElseIf dsdItem IsNot Nothing Then
                        outputName = ResolveDsdSheetName(dsdItem, FormulaTextBox.Text, hasError)
                        outputName = CStr(MakeUniqueName(outputName, usedNames))
                        plotItem.layoutname = dsdItem.Name
                    ElseIf drawingItem IsNot Nothing Then
                        outputName = ResolveDrawingObjectName(drawingItem, FormulaTextBox.Text, hasError)
                        outputName = CStr(MakeUniqueName(outputName, usedNames))
                        plotItem.layoutname = drawingItem.Name
                        ' For a title-block drawing object, only the part of the name before the
                        ' separator is kept as the layout name, and the block handle comes from
                        ' its BrefData. A separator at position 0 leaves the whole name in place.
                        Dim separatorIndex As Integer = plotItem.layoutname.IndexOf(Resources.LabelStrings.LayoutNameSeparator())
                        If drawingItem.Desc = Resources.LabelStrings.TitleBlockDesc() AndAlso separatorIndex > 0 Then
                            plotItem.layoutname = plotItem.layoutname.Substring(0, separatorIndex).Trim()
                            Dim bref As BrefData = TryCast(drawingItem.XTagObject, BrefData)
                            plotItem.titleblockhandle = bref.handle.ToString()
                        End If
                    End If
                    plotItem.outputfilename = outputName
                    ' With merging on, one PDF name wins if op1PDF is set. Otherwise sheets and
                    ' DSD sheets go by sheet set or DSD title, by subset (top-level sheets fall
                    ' back to the sheet set), or by drawing file. For a drawing object at a path
                    ' ending in Site and A101.dwg, folder grouping gives Site plus the PDF
                    ' extension, and otherwise A101 plus the extension.
                    If _documentContext.ActiveDocument.RunData.mergePDF Then
                        If _documentContext.ActiveDocument.RunData.op1PDF Then
                            plotItem.pdfDestination = _documentContext.ActiveDocument.RunData.op1PDFName & Resources.LabelStrings.PdfExtension()
                        ElseIf drawingItem Is Nothing Then
                            If _documentContext.ActiveDocument.RunData.groupSheetUnderSheetSet Then
                                If sheetItem IsNot Nothing Then
                                    plotItem.pdfDestination = sheetItem.Owner.Name & Resources.LabelStrings.PdfExtension()
                                ElseIf dsdItem IsNot Nothing Then
                                    plotItem.pdfDestination = dsdItem.Parent.Title & Resources.LabelStrings.PdfExtension()
                                End If
                            ElseIf _documentContext.ActiveDocument.RunData.groupSheetUnderSubSet Then
                                If sheetItem IsNot Nothing Then
                                    If sheetItem.Parent Is Nothing Then
                                        plotItem.pdfDestination = sheetItem.Owner.Name & Resources.LabelStrings.PdfExtension()
                                    Else
                                        plotItem.pdfDestination = CStr(sheetItem.Parent.Name + Resources.LabelStrings.PdfExtension())
                                    End If
                                ElseIf dsdItem IsNot Nothing Then
                                    plotItem.pdfDestination = dsdItem.Parent.Title & Resources.LabelStrings.PdfExtension()
                                End If
                            Else
                                plotItem.pdfDestination = Path.GetFileNameWithoutExtension(request.drawingpath) & Resources.LabelStrings.PdfExtension()
                            End If
                        ElseIf _documentContext.ActiveDocument.RunData.groupLayoutUnderFolder Then
                            plotItem.pdfDestination = Path.GetFileName(Path.GetDirectoryName(request.drawingpath)) & Resources.LabelStrings.PdfExtension()
                        Else
                            plotItem.pdfDestination = Path.GetFileNameWithoutExtension(request.drawingpath) & Resources.LabelStrings.PdfExtension()
                        End If
                    ElseIf _documentContext.ActiveDocument.RunData.createSubSetFolder Then
                        If sheetItem IsNot Nothing Then
                            plotItem.subfolders = sheetItem.SubSetPath(True)
                        ElseIf dsdItem IsNot Nothing Then
                            plotItem.subfolders = dsdItem.Parent.Title
                        ElseIf drawingItem.Parent.Parent_Root IsNot Nothing Then
                            Dim rootPath As String = drawingItem.Parent.Parent_Root.Path
                            Dim relativePath As String = drawingItem.Parent.Parent.Path
                            ' For a root named Project and a folder Arch inside it, relativePath
                            ' becomes Arch, giving Project followed by Arch. When the folder is
                            ' the root itself, the start index runs past the end, Substring
                            ' throws, and only the root name is used.
                            Try
                                relativePath = relativePath.Substring(rootPath.Length + 1)
                            Catch ex As Exception
                                relativePath = Resources.LabelStrings.DefaultText()
                            End Try
                            rootPath = Path.GetFileName(rootPath)
                            If relativePath = Resources.LabelStrings.DefaultText() Then
                                plotItem.subfolders = rootPath
                            Else
                                plotItem.subfolders = rootPath & Path.DirectorySeparatorChar & relativePath
                            End If
                        End If
                    End If
                    sheets.Add(plotItem)
                End If
            End If
        Next
        Return requests
    End Function

End Class
End Namespace
