' Manages a WinForms TreeView in which the user gathers AutoCAD drawing folders, single drawings,
' sheet set (.dst) files and publish (.dsd) files, then checks or selects entries to pick
' drawings, drawing objects or sheets. Items arrive through the Browse methods, drag and drop, or
' FromString, and all of these end in the Show methods. The Show methods reject duplicates, build
' the tree nodes, and record each top-level item both in a per-kind list and in an ordered list
' used for saving. Checking an unopened drawing queues it, and a timer opens the whole queue once
' the checking pauses. ToString and FromString round-trip the top-level items and the checked
' entries as pipe-separated lines, and Result returns what the user picked.
Imports BrimeBex.AutoCAD_SheetSet
Imports Toolbox

Namespace BrimeBex.AutoCAD_Select
   Public Class AutoCADSelectTreeView
      ''' <summary>
      ''' Shared options object that several methods change as they run: drag and drop sets
      ''' NoSubFolder to False and FromString sets OpenDrawingLater to True. Those changes stay in
      ''' effect for every later addition.
      ''' </summary>
      Public selectOpts As SelectDwgObjectOptions
      Private chkTrView As Toolbox.Treeview_Check
      Private mDwgFolds As New List(Of DrawingFolder)
      Private mDwgFiles As New List(Of DrawingFile)
      Private mSheetSets As New List(Of AutoCAD_SheetSet.SheetSet)
      Private mDsdSets As New List(Of AutoCAD_SheetSet.dsdSet)
      ''' <summary>
      ''' Holds one builder for each root folder or single drawing that is added, so that Remove and
      ''' Clear can dispose it. Sheet sets and dsd sets get no builder.
      ''' </summary>
      Private mBuilders As New List(Of AutoCadUi.DrawingTreeBuilder)
      ''' <summary>
      ''' Holds the top-level items of all four kinds in the order they were added. ToString writes
      ''' its type lines from this list, so a saved file lists items in the order they were added.
      ''' </summary>
      Private mFileOutList As New List(Of Object)
      Private mTrView As TreeView
      Public Event SheetSetAdded(sheetset As AutoCAD_SheetSet.SheetSet)
      Public Event DSDSetAdded(dsdset As AutoCAD_SheetSet.dsdSet)
      Public Event DrawingObjectAdded(dwgObject As DrawingObject, nod As TreeNode)
      Public Event CheckedSelectionChanged()
      Public Event DragDropped()
      ''' <summary>
      ''' Wires the view for use: checkboxes follow MultiSelect, and handlers for checking and
      ''' drag-drop are attached. Result reads CheckBoxes to decide whether to return checked nodes
      ''' or only the selected node.
      ''' </summary>
      Sub New(ByVal trView As TreeView, ByVal iselectOpts As SelectDwgObjectOptions)
         selectOpts = iselectOpts
         mTrView = trView
         mTrView.CheckBoxes = selectOpts.MultiSelect
         ' Keeps the selection highlight visible when the tree loses focus. The Show methods
         ' select the existing node to point at a duplicate, often while a dialog has focus.
         mTrView.HideSelection = False
         mTrView.FullRowSelect = True
         chkTrView = New Toolbox.Treeview_Check(mTrView)
         AddHandler mTrView.AfterCheck, AddressOf mTrView_AfterCheck
         AddHandler mTrView.DragEnter, AddressOf mTrView_DragEnter
         AddHandler mTrView.DragDrop, AddressOf mTrView_DragDrop
         mTrView.AllowDrop = True
      End Sub
      Private Sub mTrView_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs)
         If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            ' Keeps the dropped paths in a field, because the DragDrop handler iterates mFiles
            ' rather than reading its own event data.
            mFiles = e.Data.GetData(DataFormats.FileDrop)
         Else
            e.Effect = DragDropEffects.None
         End If

      End Sub
      Private Sub mTrView_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
         MessageBoxX.Lock()
         MessageBoxX.StartProgressionBarX("Adding files/folders ... ", "", mFiles.Count, , , TreeView.FindForm)
         Dim msg As String
         For Each fPath In mFiles
            msg = ""
            If IO.Directory.Exists(fPath) Then
               MessageBoxX.mProgBar.ProgressDescription = "Add Folder: " & fPath
               ' Dropped folders always include their subfolders. The change is made on the shared
               ' options, so it also applies to folders added later by other means.
               selectOpts.NoSubFolder = False
               Try
                  ShowFolder(fPath, msg)
               Catch ex As System.Exception
                  msg = "Unhandled error: " & ex.Message
               End Try
            Else
               MessageBoxX.mProgBar.ProgressDescription = "Add File: " & fPath
               ' The extension is upper-cased, so ".dwg" and ".DWG" both match. Files with any
               ' other extension leave msg empty and are skipped without a message.
               Dim ext As String = IO.Path.GetExtension(fPath).ToUpper
               Try
                  If ext = ".DWG" Then
                     ShowDwg(fPath, msg)
                  ElseIf ext = ".DST" Then
                     ShowSheetSet(fPath, msg)
                  ElseIf ext = ".DSD" Then
                     ShowDsdSet(fPath, msg)
                  End If
               Catch ex As System.Exception
                  msg = "Unhandled error: " & ex.Message
               End Try
            End If
            ' A failure on one item shows its message, and the loop goes on with the next dropped
            ' path.
            If msg <> "" Then
               MessageBoxX.Show(msg)
            End If
            MessageBoxX.NextStepForward(1)
            ' Cancelling stops before the next path. Items that were already added stay in the
            ' tree.
            If MessageBoxX.mProgBar.CancelClicked Then
               Exit For
            End If
         Next
         MessageBoxX.CloseProgressBar()
         MessageBoxX.Release()
         ' Raised after the loop whether it finished or was cancelled.
         RaiseEvent DragDropped()
      End Sub
      Private mFiles() As String

      ''' <summary>
      ''' A check on a drawing that has not been opened yet is deferred, so that a burst of checks
      ''' opens its drawings together under one progress bar. Checks on anything else report the
      ''' change at once.
      ''' </summary>
      Private Sub mTrView_AfterCheck(sender As Object, e As TreeViewEventArgs)
         Dim drw As DrawingFile = TryCast(Commons.GetItemFromNode(e.Node), DrawingFile)
         If drw IsNot Nothing AndAlso drw.DoneOpen = False Then
            If mDwgsToOpen Is Nothing Then mDwgsToOpen = New List(Of DrawingFile)
            mDwgsToOpen.Add(drw)
            If mTimer Is Nothing Then
               mTimer = New Windows.Forms.Timer
               mTimer.Interval = 500
               AddHandler mTimer.Tick, AddressOf mTimer_Tick
            End If
            ' Every queued check moves this timestamp forward, which pushes back the moment the
            ' queue is processed.
            mLastActionTime = Now
            mTimer.Start()
         Else
            RaiseEvent CheckedSelectionChanged()
         End If
      End Sub
      Private mLastActionTime As DateTime
      Private mTimer As Windows.Forms.Timer
      Private mDwgsToOpen As New List(Of DrawingFile)
      ''' <summary>
      ''' The timer ticks every 500 ms, but each tick acts only when more than 500 ms have passed
      ''' since the latest queued check. For example, with checks at 0 ms and 300 ms, nothing
      ''' happens until after 800 ms, and then both drawings open in one pass.
      ''' </summary>
      Private Sub mTimer_Tick(sender As Object, e As System.EventArgs)
         If (Now - mLastActionTime).TotalMilliseconds > 500 Then
            mTimer.Stop()
            If mDwgsToOpen.Count > 0 Then
               MessageBoxX.StartProgressionBarX("Open Drawings", , mDwgsToOpen.Count)
               If mDwgsToOpen.Count > 0 Then
                  For Each drw In mDwgsToOpen
                     drw.OpenAndFindObjects()
                     MessageBoxX.NextStepForward(1)
                  Next
               End If
               MessageBoxX.CloseProgressBar()
               ' The queue is emptied after opening, so the next burst starts fresh.
               ' CheckedSelectionChanged fires only after the drawings have loaded their objects.
               mDwgsToOpen.Clear()
               RaiseEvent CheckedSelectionChanged()
            End If
         End If
      End Sub

      Public ReadOnly Property TreeView As TreeView
         Get
            Return mTrView
         End Get
      End Property

      ''' <summary>
      ''' Read-only views of the internal lists. Items are added only through the Show and Browse
      ''' methods.
      ''' </summary>
      Public ReadOnly Property DrawingFiles As ObjectModel.ReadOnlyCollection(Of DrawingFile)
         Get
            Return mDwgFiles.AsReadOnly
         End Get
      End Property
      Public ReadOnly Property DrawingFolders As ObjectModel.ReadOnlyCollection(Of DrawingFolder)
         Get
            Return mDwgFolds.AsReadOnly
         End Get
      End Property
      Public ReadOnly Property SheetSets As ObjectModel.ReadOnlyCollection(Of AutoCAD_SheetSet.SheetSet)
         Get
            Return mSheetSets.AsReadOnly
         End Get
      End Property
      Public ReadOnly Property DsdSets As ObjectModel.ReadOnlyCollection(Of AutoCAD_SheetSet.dsdSet)
         Get
            Return mDsdSets.AsReadOnly
         End Get
      End Property
      ''' <summary>
      ''' Sums the four sources. For example, a folder holding 3 drawings, 2 single drawings and a
      ''' sheet set with 5 sheets give 3 + 2 + 5 = 10. Drawings inside a dsd set count once per
      ''' entry in its Drawings dictionary.
      ''' </summary>
      Public Function CountDrawings() As Integer
         Dim count As Integer = 0
         For Each fold In mDwgFolds
            count += fold.CountDrawings
         Next
         For Each dwg In mDwgFiles
            count += 1
         Next
         For Each sheetSet In mSheetSets
            count += sheetSet.SheetsCount
         Next
         For Each dsdSet In mDsdSets
            count += dsdSet.Drawings.Count
         Next
         Return count
      End Function

      ''' <summary>
      ''' Lets other code in the assembly fire this event, because VB allows RaiseEvent only inside
      ''' the class that declares the event.
      ''' </summary>
      Friend Sub RaiseDrawingObjectAdded(dwgObject As DrawingObject, fnode As TreeNode)
         RaiseEvent DrawingObjectAdded(dwgObject, fnode)
      End Sub
      ''' <summary>
      ''' get all items include AutoCAD_SheetSet.SheetSet, drawingfolder, drawingfile, drawingobject, sheet, subset
      ''' </summary>
      ''' <param name="including_setitem">include sheetset, drawingfolder, drawingfile</param>
      Public Function AllItems(Optional including_setitem As Boolean = False) As Collection
         ' Collects sheet set items first, then folders, then single drawings, then dsd sets.
         ' Sheets, drawing objects and dsd sheets are always included. Container items are added
         ' only when including_setitem is True.
         Dim col As New Collection
         For Each sh In mSheetSets
            If including_setitem Then
               col.Add(sh)
            End If
            ' Values of the sheet set that are not Sheet, such as the set's other items, are added
            ' only when including_setitem is True.
            For Each obj In sh.AllItems.Values
               Dim tsh As AutoCAD_SheetSet.Sheet = TryCast(obj, AutoCAD_SheetSet.Sheet)
               If tsh IsNot Nothing Then
                  col.Add(tsh)
               ElseIf including_setitem Then
                  col.Add(obj)
               End If
            Next
         Next
         For Each dwgf In mDwgFolds
            If including_setitem Then
               col.Add(dwgf)
               ' Subfolders are listed only as containers. Their drawings are reached through
               ' AllDrawings of the root folder.
               For Each sd In dwgf.AllSubFolders
                  col.Add(sd)
               Next
            End If
            For Each dwg In dwgf.AllDrawings
               If including_setitem Then
                  col.Add(dwg)
               End If
               ' A drawing that has not been opened can have no object list. Such a drawing adds
               ' no objects.
               If dwg.DrawingObjects IsNot Nothing Then
                  For Each obj In dwg.DrawingObjects
                     col.Add(obj)
                  Next
               End If
            Next
         Next
         For Each dwg In mDwgFiles
            If including_setitem Then
               col.Add(dwg)
            End If
            If dwg.DrawingObjects IsNot Nothing Then
               For Each obj In dwg.DrawingObjects
                  col.Add(obj)
               Next
            End If
         Next
         For Each dsdset In mDsdSets
            If including_setitem Then
               col.Add(dsdset)
            End If
            ' Each value of Drawings is itself a group of dsd sheets, so the loop is two levels
            ' deep.
            For Each sh In dsdset.Drawings.Values
               For Each s In sh
                  col.Add(s)
               Next
            Next
         Next
         Return col
      End Function
      ''' <summary>
      ''' Returns the single drawings first, then every drawing under each root folder. Drawings
      ''' belonging to sheet sets or dsd sets are not included.
      ''' </summary>
      Public Function AllDwgFiles() As Collection
         Dim col As New Collection
         For Each dwg In mDwgFiles
            col.Add(dwg)
         Next
         For Each dwgf In mDwgFolds
            For Each d In dwgf.AllDrawings
               col.Add(d)
            Next
         Next
         Return col
      End Function
      ''' <summary>
      ''' Show drawing folder on treeview
      ''' </summary>
      ''' <param name="msg">return message</param>
      Public Function ShowFolder(ByVal FolderPath As String, Optional ByRef msg As String = "", Optional ByRef cancelOpenAndFindObjects As Boolean = False, Optional Expand As Boolean = True, Optional filter As String() = Nothing) As Boolean
         ' Returns False with a message in msg for a missing folder or a rejected duplicate. In
         ' either case the tree and the lists are unchanged.
         If Not FileIO.FileSystem.DirectoryExists(FolderPath) Then
            msg = "Folder path not found."
            Return False
         End If
         For Each df In mDwgFolds
            Dim existing As DrawingFolder = TryCast(df.Has(FolderPath), DrawingFolder)
            If existing IsNot Nothing Then
               ' When Has returns the root itself, the same folder was already added. That is
               ' rejected even if NoDuplication is off, and the existing node is selected.
               If existing Is df Then
                  Dim nn As TreeNode = Commons.GetNodeFromObject(existing, mTrView.Nodes)
                  Me.mTrView.SelectedNode = nn
                  msg = ("Folder already exists in TreeView.")
                  Return False
               ElseIf selectOpts.NoDuplication Then
                  Dim nn As TreeNode = Commons.GetNodeFromObject(existing, mTrView.Nodes)
                  Me.mTrView.SelectedNode = nn
                  msg = ("Folder already exists in TreeView.")
                  Return False
               End If
            End If
         Next
         ' The comparisons from here on are case-insensitive, because both sides are lower-cased.
         If selectOpts.NoDuplication Then
            Dim fpath As String = FolderPath.ToLower
            ' Without subfolders, only single drawings that sit directly in this folder count as
            ' duplicates.
            If selectOpts.NoSubFolder Then
               For Each dwg In mDwgFiles
                  If (IO.Path.GetDirectoryName(dwg.Path).ToLower = fpath) Then
                     msg = ("Folder has drawing already exists in TreeView: " & dwg.Path)
                     Return False
                  End If

               Next
            Else
               For Each dwg In mDwgFiles
                  Dim path As String = IO.Path.GetDirectoryName(dwg.Path).ToLower
                  ' Appending the separator keeps a folder such as "plans" from matching a sibling
                  ' such as "plans2".
                  If (path = fpath) Or path.StartsWith(fpath & IO.Path.DirectorySeparatorChar) Then
                     msg = ("Folder has drawing already exists in TreeView")
                     Return False
                  End If
               Next
               ' Rejects the new folder when an existing root lies inside it. The case where an
               ' existing root contains the new folder was already caught by Has above.
               For Each fold In mDwgFolds
                  Dim path As String = fold.Path.ToLower
                  If path.StartsWith(fpath & IO.Path.DirectorySeparatorChar) Then
                     msg = ("Folder has subfolder already exists in TreeView: " & fold.Path)
                     Return False
                  End If
               Next
            End If
         End If

         ' The folder recurses into subfolders unless NoSubFolder is set, and the optional filter
         ' is passed through.
         Dim rootFolder As New DrawingFolder(FolderPath, Nothing, selectOpts.ObjectTypeName, "", Not selectOpts.NoSubFolder, filter:=filter)
         Dim builder As New AutoCadUi.DrawingTreeBuilder(rootFolder, mTrView, Me, False, selectOpts.NoEmptyFolder)
         mDwgFolds.Add(rootFolder)
         mBuilders.Add(builder)
         mFileOutList.Add(rootFolder)
         ' When OpenDrawingLater is set, drawings stay unopened until a check or LoadAllDrawings
         ' opens them. cancelOpenAndFindObjects is passed by reference, so a cancel during opening
         ' reaches the caller.
         If Not selectOpts.OpenDrawingLater Then rootFolder.OpenAndFindObjects(cancelOpenAndFindObjects)
         If Not Expand Then
            Commons.GetNodeFromObject(rootFolder, mTrView.Nodes).Collapse()
         End If
         Return True
      End Function
      ''' <summary>
      ''' Lets other code in the assembly fire CheckedSelectionChanged, which VB can raise only
      ''' inside this class.
      ''' </summary>
      Friend Sub RaiseCheckedSelectionChanged()
         RaiseEvent CheckedSelectionChanged()
      End Sub
      ''' <summary>
      ''' Bolds only the top-level nodes whose image key is not "Drawing", which sets folders and
      ''' sets apart from single drawings.
      ''' </summary>
      Public Sub SetPrimeNodesBold()
         mTrView.BeginUpdate()
         Try
            ' The bold font is built once from the tree's font and reused on later calls.
            If Me.mPrimeNodeFont Is Nothing Then mPrimeNodeFont = New Font(TreeView.Font, FontStyle.Bold)
            For Each nod As TreeNode In mTrView.Nodes
               If nod.ImageKey <> "Drawing" Then
                  nod.NodeFont = mPrimeNodeFont
               End If
            Next
         Catch
         End Try
         ' EndUpdate sits outside the Try, so it always pairs with BeginUpdate even when the loop
         ' throws.
         mTrView.EndUpdate()
      End Sub
      Private mPrimeNodeFont As Font
      ''' <summary>
      ''' Returns False with msg set when the file is missing or already present. Otherwise it adds
      ''' the drawing as a new top-level item.
      ''' </summary>
      Public Function ShowDwg(ByVal dwgPath As String, Optional ByRef msg As String = "", Optional Expand As Boolean = True) As Boolean
         If Not IO.File.Exists(dwgPath) Then
            msg = ("Drawing not found.")
            Return False
         End If
         For Each dwg In mDwgFiles
            ' Path comparison ignores letter case.
            If dwg.Path.ToLower = dwgPath.ToLower Then
               Dim nn As TreeNode = Commons.GetNodeFromObject(dwg, mTrView.Nodes)
               Me.mTrView.SelectedNode = nn
               msg = ("Drawing already exists in TreeView: " & IO.Path.GetFileName(dwgPath))
               Return False
            End If
         Next
         ' With NoDuplication on, a drawing that lies under an already added folder is rejected,
         ' and that folder's entry is selected.
         If selectOpts.NoDuplication Then
            For Each df In mDwgFolds
               Dim existing As Object = df.Has(dwgPath.ToLower)
               If existing IsNot Nothing Then
                  If existing IsNot Nothing Then
                     Dim nn As TreeNode = Commons.GetNodeFromObject(existing, mTrView.Nodes)
                     Me.mTrView.SelectedNode = nn
                     msg = ("Folder already exists in TreeView: " & IO.Path.GetFileName(dwgPath))
                     Return False
                  End If
               End If
            Next
         End If
         ' Unlike ShowFolder, the drawing also receives the object name wildcard from the options.
         Dim newdwg As New DrawingFile(dwgPath, Nothing, selectOpts.ObjectTypeName, selectOpts.ObjectNameWildCard)

         mDwgFiles.Add(newdwg)
         mFileOutList.Add(newdwg)
         Dim builder As New AutoCadUi.DrawingTreeBuilder(newdwg, mTrView, Me, False, Expand)
         mBuilders.Add(builder)
         ' As in ShowFolder, the drawing is opened at once unless OpenDrawingLater is set.
         If Not selectOpts.OpenDrawingLater Then newdwg.OpenAndFindObjects()
         If Not Expand Then
            Commons.GetNodeFromObject(newdwg, mTrView.Nodes).Collapse()
         End If
         Return True
      End Function
      ''' <summary>
      ''' Same contract as ShowDwg, for .dst sheet set files. Exceptions are caught here and
      ''' reported through msg.
      ''' </summary>
      Public Function ShowSheetSet(ByVal dstPath As String, Optional ByRef msg As String = "", Optional Expand As Boolean = True) As Boolean
         If Not IO.File.Exists(dstPath) Then
            msg = ("SheetSet not found.")
            Return False
         End If
         For Each sh In mSheetSets
            ' The duplicate test compares paths exactly, including letter case.
            If sh.Path = dstPath Then
               Dim nn As TreeNode = Commons.GetNodeFromObject(sh, mTrView.Nodes)
               Me.mTrView.SelectedNode = nn
               msg = ("SheetSet exists in TreeView")
               Return False
            End If
         Next
         Try
            ' The set is added to the lists only after both loading and display succeed. A failure
            ' therefore leaves the lists unchanged.
            Dim newsheetset As New AutoCAD_SheetSet.SheetSet(dstPath)
            AutoCAD_SheetSet.SheetSet.ShowOnTreeView(newsheetset, mTrView, False, , Expand)
            mSheetSets.Add(newsheetset)
            mFileOutList.Add(newsheetset)
            RaiseEvent SheetSetAdded(newsheetset)
            Return True
         Catch ex As Exception
            ' Every exception produces the same fixed message, and the exception's own text is not
            ' included.
            msg = "Can not open Sheet Set: " & dstPath & vbCrLf & "----------" & vbCrLf & "Sheet Set might be in used by other application, or invalid dst file format."
            Return False
         End Try
      End Function
      ''' <summary>
      ''' Same contract as ShowSheetSet, for .dsd publish files. The duplicate test compares paths
      ''' exactly.
      ''' </summary>
      Public Function ShowDsdSet(ByVal dsdPath As String, Optional ByRef msg As String = "", Optional Expand As Boolean = True) As Boolean
         If Not IO.File.Exists(dsdPath) Then
            msg = ("File not found.")
            Return False
         End If
         For Each sh In mDsdSets
            If sh.Path = dsdPath Then
               Dim nn As TreeNode = Commons.GetNodeFromObject(sh, mTrView.Nodes)
               Me.mTrView.SelectedNode = nn
               msg = ("DsdSet exists in TreeView")
               Return False
            End If
         Next
         ' This method catches no exceptions. Errors from reading the file reach the caller. The
         ' drag-and-drop handler and BrowseDsdSet catch them.
         Dim newDsdSet As New AutoCAD_SheetSet.dsdSet(dsdPath)
         AutoCAD_SheetSet.dsdSet.ShowOnTreeView(newDsdSet, mTrView, False, , Expand)
         mDsdSets.Add(newDsdSet)
         mFileOutList.Add(newDsdSet)
         RaiseEvent DSDSetAdded(newDsdSet)
         Return True
      End Function

      ''' <summary>
      ''' Returns the ShowFolder result when a folder is chosen, showing its message on failure.
      ''' folderPath receives the chosen path.
      ''' </summary>
      Public Function BrowseFolder(Optional ByRef folderPath As String = "", Optional filter As String() = Nothing) As Boolean
         Dim dia As New Ookii.Dialogs.VistaFolderBrowserDialog
         Dim msg As String = ""
         If dia.ShowDialog(TreeView.FindForm) = DialogResult.OK Then
            folderPath = dia.SelectedPath
            Dim ok As Boolean = ShowFolder(folderPath, msg, filter:=filter)
            If ok = False Then MessageBoxX.Show("Invalid folder: " & msg)
            Return ok
         End If
         Return False
      End Function
      ''' <summary>
      ''' Adds each chosen file through ShowDwg. Messages from ShowDwg are not shown, and the method
      ''' returns True whenever the dialog is confirmed. dwgs receives the chosen paths.
      ''' </summary>
      Public Function BrowseDrawings(Optional Multi As Boolean = False, Optional ByRef dwgs As String() = Nothing, Optional ByRef filter As String = "dwg|*.dwg") As Boolean
         Dim dia As New OpenFileDialog
         dia.Multiselect = Multi
         dia.Filter = filter
         If dia.ShowDialog(TreeView.FindForm) = DialogResult.OK Then
            dwgs = dia.FileNames
            Dim ProgBar As New Toolbox.ProgressionBarX(TreeView.FindForm)
            Dim msg As String = ""
            ProgBar.Title = "Add Drawings"
            Using ProgBar
               Dim count As Integer = 0
               ProgBar.Show()
               For Each path In dwgs
                  ShowDwg(path, msg)
                  count += 1
                  ' Progress is the share of files processed so far. For example, after the 2nd of
                  ' 4 files, 2 / 4 * 100 = 50.
                  ProgBar.Running("Drawing: " & IO.Path.GetFileName(path), count / dwgs.Length * 100)
                  ' Jumping to the label leaves the Using block, so the progress bar is still
                  ' disposed.
                  If ProgBar.CancelClicked Then GoTo DoneAdding
               Next
            End Using
DoneAdding:
            Return True
         End If
         Return False
      End Function
      Public Function BrowseSheetSet(Optional Multi As Boolean = False, Optional ByRef dsts As String() = Nothing) As Boolean
         Dim dia As New OpenFileDialog
         dia.Multiselect = Multi
         dia.Filter = "SheetSet|*.dst"
         If dia.ShowDialog(TreeView.FindForm) = DialogResult.OK Then
            Dim msg As String = ""
            dsts = dia.FileNames
            Dim pBar As New Toolbox.ProgressionBarX(TreeView.FindForm)
            ' Lock is placed before the loop and Release after the label, so both normal
            ' completion and cancel pass through Release.
            MessageBoxX.Lock()
            pBar.Title = "Add Drawings"
            Using pBar
               Dim count As Integer = 0
               pBar.Show()
               For Each path In dsts
                  If Not ShowSheetSet(path, msg) Then MessageBoxX.Show(msg)
                  count += 1
                  pBar.Running("Drawing: " & IO.Path.GetFileName(path), count / dsts.Length * 100)
                  If pBar.CancelClicked Then GoTo DoneAdding
               Next
            End Using
DoneAdding:
            MessageBoxX.Release()
            Return True
         End If
         Return False
      End Function
      ''' <summary>
      ''' Adds each chosen .dsd file. Exceptions from ShowDsdSet are caught here per file, so one
      ''' bad file does not stop the rest.
      ''' </summary>
      Public Function BrowseDsdSet(Optional Multi As Boolean = False, Optional ByRef dsds As String() = Nothing) As Boolean
         Dim dia As New OpenFileDialog
         dia.Multiselect = Multi
         dia.Filter = "Publish dsd file|*.dsd"
         If dia.ShowDialog(TreeView.FindForm) = DialogResult.OK Then
            Dim msg As String = ""
            Dim pBar As New Toolbox.ProgressionBarX(TreeView.FindForm)
            dsds = dia.FileNames
            pBar.Title = "Add Publish DSD Files"
            Using pBar
               Dim count As Integer = 0
               pBar.Show()
               For Each path In dsds
                  Try
                     ShowDsdSet(path, msg)
                  Catch ex As System.Exception
                     MessageBoxX.Show("Unhandled error: " & ex.Message)
                  End Try
                  count += 1
                  pBar.Running("DSD File: " & IO.Path.GetFileName(path), count / dsds.Length * 100)
                  If pBar.CancelClicked Then GoTo DoneAdding
               Next
            End Using
DoneAdding:
            Return True
         End If
         Return False
      End Function
      ''' <summary>
      ''' Removes a top-level item from the tree, from its per-kind list and from the save order.
      ''' Child nodes are refused, with a message unless NoMsgAlert is True.
      ''' </summary>
      Public Function Remove(nod As TreeNode, Optional NoMsgAlert As Boolean = False) As Boolean
         If nod Is Nothing Then Return False
         If nod.Parent IsNot Nothing Then
            If Not NoMsgAlert Then Commons.MessageBoxShow("Only primary item can be removed.")
            Return False
         End If
         Dim dwg As DrawingFile = TryCast(nod.Tag, DrawingFile)
         Dim fold As DrawingFolder = TryCast(nod.Tag, DrawingFolder)
         Dim dst As AutoCAD_SheetSet.SheetSet = TryCast(nod.Tag, AutoCAD_SheetSet.SheetSet)
         Dim dsd As AutoCAD_SheetSet.dsdSet = TryCast(nod.Tag, AutoCAD_SheetSet.dsdSet)
         Try
            ' Dropping the item from the ordered list means a later ToString no longer saves it.
            mFileOutList.Remove(nod.Tag)
         Catch : End Try
         If fold IsNot Nothing Then

            nod.Remove()
            mDwgFolds.Remove(fold)
            ' Exit For follows the removal at once. Continuing to enumerate a List after changing
            ' it would throw.
            For Each bd In mBuilders
               If bd.Folder() Is fold Then
                  bd.Dispose()
                  mBuilders.Remove(bd)
                  Exit For
               End If
            Next

         ElseIf dwg IsNot Nothing Then
            nod.Remove()
            mDwgFiles.Remove(dwg)
            For Each bd In mBuilders
               If bd.Drawing() Is dwg Then
                  bd.Dispose()
                  mBuilders.Remove(bd)
                  Exit For
               End If
            Next
         ElseIf dst IsNot Nothing Then
            ' Sheet sets and dsd sets have no builder to dispose.
            nod.Remove()
            mSheetSets.Remove(dst)
         ElseIf dsd IsNot Nothing Then
            nod.Remove()
            mDsdSets.Remove(dsd)
         Else
            ' The tag matches none of the four kinds, so the node stays in the tree.
            Return False
         End If
         Return True
      End Function

      ''' <summary>
      ''' Opens every folder and single drawing. cancel is set to True when the user cancels or when
      ''' a folder's opening reports a cancel, and stopping leaves items opened so far as they are.
      ''' </summary>
      Public Sub LoadAllDrawings(Optional ByRef cancel As Boolean = False)
         Dim pBar As New Toolbox.ProgressionBarX(TreeView.FindForm)
         Dim count As Integer = 0
         ' Folders weigh 2 steps and single drawings 1. For example, 2 folders and 3 drawings give
         ' a total of 7, and after the folders the bar shows 4 / 7 * 100, about 57.
         Dim total As Integer = Me.mDwgFiles.Count + Me.mDwgFolds.Count * 2
         Using pBar
            For Each fold In Me.mDwgFolds
               fold.OpenAndFindObjects(cancel)
               count += 2
               pBar.Running("Load drawings in folder: " & fold.Name, count / total * 100)
               If pBar.CancelClicked Or cancel Then
                  cancel = True
                  Exit Sub
               End If
            Next
            For Each dwg In Me.mDwgFiles
               dwg.OpenAndFindObjects()
               count += 1
               pBar.Running("Load drawing: " & dwg.Name, count / total * 100)
               If pBar.CancelClicked Then
                  cancel = True
                  Exit Sub
               End If
            Next
         End Using
      End Sub

      ''' <summary>
      ''' With checkboxes, every checked node is considered; otherwise only the selected node. With
      ''' no selection the result is Nothing rather than an empty list.
      ''' </summary>
      Public Function Result() As List(Of Object)
         Dim lst As New List(Of Object)
         Dim lst_nod As List(Of TreeNode)
         If mTrView.CheckBoxes Then
            lst_nod = Toolbox.Treeview_Check.AllSelectedNodes(mTrView)
         Else
            Dim snode As TreeNode = mTrView.SelectedNode
            If snode Is Nothing Then Return Nothing
            lst_nod = New List(Of TreeNode)
            lst_nod.Add(snode)
         End If
         For Each nd In lst_nod
            Dim dwgobj As DrawingObject = TryCast(nd.Tag, DrawingObject)
            Dim dwg As DrawingFile = TryCast(nd.Tag, DrawingFile)
            Dim sheet As AutoCAD_SheetSet.Sheet = TryCast(nd.Tag, AutoCAD_SheetSet.Sheet)
            Dim dsd As AutoCAD_SheetSet.dsdSheet = TryCast(nd.Tag, AutoCAD_SheetSet.dsdSheet)
            ' When no object type is set, drawings are the result; otherwise drawing objects are.
            ' Nodes of the other of these two kinds are ignored.
            If selectOpts.ObjectTypeName = "" Then
               If dwg IsNot Nothing Then
                  lst.Add(dwg)
               End If
            Else
               If dwgobj IsNot Nothing Then
                  lst.Add(dwgobj)
               End If
            End If
            ' Sheets and dsd sheets are returned whatever the object type setting.
            If sheet IsNot Nothing Then lst.Add(sheet)
            If dsd IsNot Nothing Then lst.Add(dsd)
         Next
         Return lst
      End Function
      ''' <summary>
      ''' Produces one line per top-level item, "1|" for folders, "2|" for drawings, "3|" for sheet
      ''' sets and "4|" for dsd sets, followed by the path. Then one "5|" line per checked entry
      ''' carries its CheckKey. FromString reads this same format.
      ''' </summary>
      Public Overrides Function ToString() As String
         Dim data As String = ""
         For Each obj In mFileOutList
            Dim dwgf As DrawingFolder = TryCast(obj, DrawingFolder)
            Dim dwg As DrawingFile = TryCast(obj, DrawingFile)
            Dim sheetSet As AutoCAD_SheetSet.SheetSet = TryCast(obj, AutoCAD_SheetSet.SheetSet)
            Dim dsd As AutoCAD_SheetSet.dsdSet = TryCast(obj, AutoCAD_SheetSet.dsdSet)
            If dwgf IsNot Nothing Then
               data &= "1|" & dwgf.Path & vbCrLf
            ElseIf dwg IsNot Nothing Then
               data &= "2|" & dwg.Path & vbCrLf
            ElseIf sheetSet IsNot Nothing Then
               data &= "3|" & sheetSet.Path & vbCrLf
            ElseIf dsd IsNot Nothing Then
               data &= "4|" & dsd.Path & vbCrLf
            End If
         Next
         Dim col As Collection = Me.AllItems(True)
         ' Only entries whose node exists and is checked are written.
         For Each obj In col
            Dim nod As TreeNode = GetNodeFromObject(obj)
            If nod IsNot Nothing AndAlso nod.Checked Then
               Dim dwgobj As DrawingObject = TryCast(obj, DrawingObject)
               ' For a checked drawing object, a "6|" line with its drawing's path is written
               ' before its "5|" line. FromString uses it to open that drawing, so the object
               ' exists when the checks are restored.
               If dwgobj IsNot Nothing Then
                  data &= "6|" & dwgobj.Parent.Path & vbCrLf
               End If
               data &= "5|" & CheckKey(obj) & vbCrLf
            End If
         Next
         Return data
      End Function

      ''' <summary>
      ''' Builds the text key that identifies an entry between ToString and FromString. A sheet
      ''' gives set path|subset path|title and number; for example, title "Plan" with number "A-101"
      ''' ends in "|Plan A-101". Objects and dsd sheets give parent path|name, a subset gives set
      ''' path|title, and containers give their path. Unknown objects give an empty key.
      ''' </summary>
      Private Function CheckKey(ByVal obj As Object) As String
         Dim sheet As AutoCAD_SheetSet.Sheet = TryCast(obj, AutoCAD_SheetSet.Sheet)
         Dim dwgobj As DrawingObject = TryCast(obj, DrawingObject)
         Dim dsd As AutoCAD_SheetSet.dsdSheet = TryCast(obj, AutoCAD_SheetSet.dsdSheet)
         Dim fpath As String = ""
         If sheet IsNot Nothing Then
            fpath = sheet.Owner.Path
            fpath = fpath & "|" & sheet.SubSetPath(True) & "|" & sheet.Title & " " & sheet.Number
         ElseIf dwgobj IsNot Nothing Then
            fpath = dwgobj.Parent.Path & "|" & dwgobj.Name
         ElseIf dsd IsNot Nothing Then
            fpath = dsd.Parent.Path & "|" & dsd.Name
         Else
            Dim sheetSet As AutoCAD_SheetSet.SheetSet = TryCast(obj, AutoCAD_SheetSet.SheetSet)
            Dim subset As AutoCAD_SheetSet.SubSet = TryCast(obj, AutoCAD_SheetSet.SubSet)
            Dim dwgf As DrawingFolder = TryCast(obj, DrawingFolder)
            Dim dsdset As AutoCAD_SheetSet.dsdSet = TryCast(obj, AutoCAD_SheetSet.dsdSet)
            Dim dwg As DrawingFile = TryCast(obj, DrawingFile)
            If dwg IsNot Nothing Then
               fpath = dwg.Path
            ElseIf sheetSet IsNot Nothing Then
               fpath = sheetSet.Path
            ElseIf subset IsNot Nothing Then
               fpath = subset.Owner.Path & "|" & subset.Title
            ElseIf dwgf IsNot Nothing Then
               fpath = dwgf.Path
            ElseIf dsdset IsNot Nothing Then
               fpath = dsdset.Path
            End If
         End If
         Return fpath
      End Function

      ''' <summary>
      ''' Empties the tree and all lists, disposing each builder so it no longer reacts to its
      ''' folder or drawing.
      ''' </summary>
      Public Sub Clear()
         mTrView.Nodes.Clear()
         mDwgFiles.Clear()
         mDwgFolds.Clear()
         mDsdSets.Clear()
         mSheetSets.Clear()
         For Each bd In mBuilders
            bd.Dispose()
         Next
         mBuilders.Clear()
         mFileOutList.Clear()
      End Sub
      ''' <summary>
      ''' Rebuilds the tree from ToString output. It replaces the current contents, adds items
      ''' without opening drawings, opens only the drawings named on "6|" lines, and then re-checks
      ''' the entries whose keys appear on "5|" lines.
      ''' </summary>
      Public Sub FromString(ByVal text As String, Optional ByRef errMsg As String = "")
         If text = "" Then Exit Sub
         Dim ProgBar As New Toolbox.ProgressionBarX(TreeView.FindForm)
         Dim lnCount As Integer = 0
         ProgBar.Title = "Loading TreeView ..."
         ' Lines are split on CR LF, matching what ToString writes.
         Dim lns() As String = text.Split(New String() {vbCrLf}, System.StringSplitOptions.None)
         Clear()
         Dim cancelOpenAndFindObjects As Boolean = False
         ProgBar.DisableCancel = True
         ' Drawings are added unopened so that loading is fast. The setting stays True after
         ' loading, so later additions are deferred too.
         selectOpts.OpenDrawingLater = True
         Using ProgBar

            Dim checkItem As New List(Of String)
            For Each tline In lns
               lnCount += 1
               ' Lines without a "|", such as the empty line after the last CR LF, are skipped.
               If tline Like "*|*" Then
                  Try
                     ' The first character is the type digit, and the data starts at index 2,
                     ' after the separator.
                     Dim mode As String = Val(tline.Substring(0, 1))
                     Dim dat As String = tline.Substring(2)
                     ProgBar.Running(dat, lnCount / lns.Length * 100)
                     Select Case mode
                        Case 1
                           ShowFolder(dat, , cancelOpenAndFindObjects, False)
                        Case 2
                           ShowDwg(dat, , False)
                        Case 3
                           ShowSheetSet(dat, , False)
                        Case 4
                           ShowDsdSet(dat, , False)
                        Case 6
                           ' Opens every drawing, single or inside a folder, whose path matches,
                           ' ignoring letter case.
                           For Each drw As DrawingFile In AllDwgFiles()
                              If drw.Path.ToLower = dat.ToLower Then drw.OpenAndFindObjects()
                           Next
                        Case 5
                           checkItem.Add(dat.ToLower)
                     End Select
                  Catch ex As Exception
                     ' A failing line appends the line and its error to errMsg, and loading
                     ' continues with the next line.
                     errMsg &= tline & vbCrLf & ex.Message
                  End Try
               End If
            Next
            ' Checks are restored only after all lines are processed, so that containers and
            ' opened drawings already exist. Keys are compared in lower case.
            Dim items As Collection = Me.AllItems(True)
            For Each item In items
               Dim fpath As String = CheckKey(item)
               fpath = fpath.ToLower
               Dim found As Boolean = False
               For Each s In checkItem
                  If fpath = s Then
                     Dim nod As TreeNode = GetNodeFromObject(item)
                     nod.Checked = True
                     ' Expands every ancestor so that a restored check is visible.
                     Do While nod.Parent IsNot Nothing
                        nod.Parent.Expand()
                        nod = nod.Parent
                     Loop
                     found = True
                     Exit For
                  End If
               Next
               ' A matched key is removed, so it can match only one item, unless the key appeared
               ' more than once in the text.
               If found Then
                  checkItem.Remove(fpath)
               End If
            Next
         End Using
      End Sub

      ''' <summary>
      ''' Writes the ToString output to fpath, replacing any existing file.
      ''' </summary>
      Public Sub Save(ByVal fpath As String)
         Dim data As String = ToString()
         IO.File.WriteAllText(fpath, data)
      End Sub
      ''' <summary>
      ''' Builds the path as folderPath\filename.txt and saves there.
      ''' </summary>
      Public Sub Save(ByVal folderPath As String, ByVal filename As String)
         Dim fpath As String = IO.Path.Combine(folderPath, filename & ".txt")
         Save(fpath)
      End Sub
      ''' <summary>
      ''' Reads a file written by Save and rebuilds the tree from it.
      ''' </summary>
      Public Sub Open(ByVal fpath As String)
         Dim data As String = IO.File.ReadAllText(fpath)
         FromString(data, "")
      End Sub

      ''' <summary>
      ''' Reloads every drawing from AllDwgFiles under a progress bar that cannot be cancelled. It
      ''' applies the current object type first, so a changed ObjectTypeName takes effect. A drawing
      ''' whose reload throws is skipped.
      ''' </summary>
      Public Sub ReloadAllDrawings(Title As String, Optional ParentForm As Form = Nothing)
         ' With an empty tree there is nothing to reload, and no progress bar is shown.
         If TreeView.Nodes.Count = 0 Then Exit Sub
         Dim col As Collection = AllDwgFiles()
         MessageBoxX.Lock()
         MessageBoxX.StartProgressionBarX(Title, , col.Count, , , ParentForm)
         MessageBoxX.mProgBar.DisableCancel = True
         For Each f In Me.mDwgFolds
            f.ObjectTypeName = selectOpts.ObjectTypeName
         Next
         For Each drw In col
            Try
               Dim f As DrawingFile = TryCast(drw, DrawingFile)
               If f IsNot Nothing Then
                  f.ObjectTypeName = selectOpts.ObjectTypeName
                  f.Reload()
               End If
               MessageBoxX.NextStepForward(1)
            Catch ex As Exception
            End Try
         Next
         MessageBoxX.CloseProgressBar()
         MessageBoxX.Release()
      End Sub

      ''' <summary>
      ''' Searches the tree's root node collection for the node that shows obj, using the shared
      ''' lookup in SheetSet.
      ''' </summary>
      Public Function GetNodeFromObject(ByVal obj As Object) As TreeNode
         Return AutoCAD_SheetSet.SheetSet.GetNodeFromObject(obj, mTrView.Nodes)
      End Function
   End Class
End Namespace
