' Builds and maintains a WinForms TreeView for a DrawingFolder or a single DrawingFile, with
' folder, drawing and drawing-object nodes. Drawings whose objects are not yet loaded get a "..."
' placeholder child, and the objects are loaded when the node is expanded or checked. Checks are
' collected and handled later on Application.Idle, where the shallowest checked folder or file is
' opened. Events from the folder or file rebuild the object nodes and drive a progress window
' shared by all instances. Dispose detaches every handler the constructors attached.
Imports System.Drawing
Imports System.Windows.Forms

Namespace AutoCadUi
Friend Class DrawingTreeBuilder
    Implements IDisposable

    ''' <summary>
    ''' Walks the tree recursively and returns only nodes tagged with a DrawingFile. It descends
    ''' into DrawingFolder nodes but not into drawing nodes, and skips nodes with any other tag.
    ''' With no parentNode it starts at the tree's top-level nodes.
    ''' </summary>
    Public Shared Function GetDrawingNodes(ByVal treeView As TreeView, Optional ByVal parentNode As TreeNode = Nothing) As List(Of TreeNode)
        Dim nodes As TreeNodeCollection
        If parentNode Is Nothing Then
            nodes = treeView.Nodes
        Else
            nodes = parentNode.Nodes
        End If

        Dim result As New List(Of TreeNode)
        For Each node As TreeNode In nodes
            Dim drawingFile = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFile)
            Dim drawingFolder = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFolder)
            If drawingFile IsNot Nothing Then
                result.Add(node)
            ElseIf drawingFolder IsNot Nothing Then
                Dim subNodes = GetDrawingNodes(treeView, node)
                result.AddRange(subNodes.ToArray)
            End If
        Next

        Return result
    End Function

#Region " Fields & icon properties "

    ''' <summary>
    ''' Only one of mFolder and mDrawing is set, depending on which constructor ran; Dispose uses
    ''' this to choose which events to detach.
    ''' </summary>
    Private mFolder As BrimeBex.AutoCAD_Select.DrawingFolder
    Private mDrawing As BrimeBex.AutoCAD_Select.DrawingFile
    Private mTree As TreeView
    Private mRootNode As TreeNode
    Private mSelectTreeView As BrimeBex.AutoCAD_Select.AutoCADSelectTreeView
    ''' <summary>
    ''' True while this instance opens drawings itself, so OnOpenDrawingsDone does not also rebuild
    ''' the same nodes.
    ''' </summary>
    Private mOpening As Boolean
    ''' <summary>
    ''' Shared, so one progress window serves every builder; it is created on the first
    ''' OnOpenDrawing and disposed in OnOpenDrawingsDone.
    ''' </summary>
    Private Shared mProgressBar As Toolbox.ProgressionBarX
    Private mChecking As Boolean
    ''' <summary>
    ''' The pending node for the next idle pass; it holds the checked node with the lowest Level
    ''' since the last pass.
    ''' </summary>
    Private mCheckedNode As TreeNode
    Private mFlag As Boolean
    Private mDisposed As Boolean

    Public Shared ReadOnly Property GetFolderIcon() As Image
        Get
            Return Icons.FolderOpenIcon
        End Get
    End Property

    Public Shared ReadOnly Property GetDrawingIcon() As Image
        Get
            Return Icons.DwgIcon
        End Get
    End Property

#End Region    ' Fields & icon properties

#Region " Properties "

    Public ReadOnly Property RootNode() As TreeNode
        Get
            Return mRootNode
        End Get
    End Property

    Public ReadOnly Property Drawing() As BrimeBex.AutoCAD_Select.DrawingFile
        Get
            Return mDrawing
        End Get
    End Property

    Public ReadOnly Property Folder() As BrimeBex.AutoCAD_Select.DrawingFolder
        Get
            Return mFolder
        End Get
    End Property

    Public ReadOnly Property Tree() As TreeView
        Get
            Return mTree
        End Get
    End Property

#End Region    ' Properties

#Region " Public constructors "

    Public Sub New(ByVal drawingFile As BrimeBex.AutoCAD_Select.DrawingFile, ByVal treeView As TreeView, ByVal selectTreeView As BrimeBex.AutoCAD_Select.AutoCADSelectTreeView, Optional ByVal clearNodes As Boolean = False, Optional ByVal expand As Boolean = True)
        mDrawing = drawingFile
        mTree = treeView
        mTree.FullRowSelect = True
        mSelectTreeView = selectTreeView

        ' The tree handlers are attached to the TreeView itself, so several builders on one tree
        ' each get every event. Tree_AfterCheck filters by root node for this reason.
        AddHandler mDrawing.WildCardChanged, AddressOf OnWildCardChanged
        AddHandler mDrawing.OpenDrawingsDone, AddressOf OnOpenDrawingsDone
        If clearNodes Then treeView.Nodes.Clear()
        AddImages()

        Dim imageKey = "Drawing"
        mRootNode = treeView.Nodes.Add(drawingFile.Name)
        mRootNode.ImageKey = imageKey
        mRootNode.SelectedImageKey = imageKey
        mRootNode.Tag = drawingFile
        mRootNode.ToolTipText = drawingFile.Path
        If drawingFile.DrawingObjects IsNot Nothing Then
            AddDrawingObjectNodes(drawingFile, mRootNode)
        Else
            ' The placeholder gives the unloaded drawing an expand glyph, and expanding it
            ' triggers the lazy load in Tree_BeforeExpand.
            Dim emptyNode = mRootNode.Nodes.Add("...")
            emptyNode.ImageKey = "None"
            emptyNode.SelectedImageKey = "None"
        End If
        AddHandler treeView.BeforeExpand, AddressOf Tree_BeforeExpand
        AddHandler treeView.AfterCheck, AddressOf Tree_AfterCheck
        If expand Then
            mRootNode.Expand()
        Else
            mRootNode.Collapse(False)
        End If
    End Sub

#End Region    ' Public constructors

#Region " Private methods "

    ''' <summary>
    ''' Adds each image key only if it is missing, so several builders can share one tree's
    ''' ImageList without duplicate keys.
    ''' </summary>
    Private Sub AddImages()
        If mTree.ImageList Is Nothing Then mTree.ImageList = New ImageList()

        If Not mTree.ImageList.Images.ContainsKey("Folder") Then mTree.ImageList.Images.Add("Folder", GetFolderIcon)
        If Not mTree.ImageList.Images.ContainsKey("Drawing") Then mTree.ImageList.Images.Add("Drawing", GetDrawingIcon)
        If Not mTree.ImageList.Images.ContainsKey("None") Then mTree.ImageList.Images.Add("None", Icons.NoneIcon)
        If Not mTree.ImageList.Images.ContainsKey("Sheet") Then mTree.ImageList.Images.Add("Sheet", AutoCAD_SheetSet.SheetSet.SheetIcon)
    End Sub

    Public Sub New(ByVal drawingFolder As BrimeBex.AutoCAD_Select.DrawingFolder, ByVal treeView As TreeView, ByVal selectTreeView As BrimeBex.AutoCAD_Select.AutoCADSelectTreeView, Optional ByVal clearNodes As Boolean = False, Optional ByVal hideEmptyFolders As Boolean = False, Optional ByVal expand As Boolean = True)
        mSelectTreeView = selectTreeView
        mFolder = drawingFolder
        mTree = treeView
        mTree.FullRowSelect = True

        AddHandler mFolder.WildCardChanged, AddressOf OnWildCardChanged
        AddHandler mFolder.OpenDrawing, AddressOf OnOpenDrawing
        AddHandler mFolder.OpenDrawingsDone, AddressOf OnOpenDrawingsDone
        If clearNodes Then treeView.Nodes.Clear()
        AddImages()

        Dim imageKey = "Folder"
        ' Unlike the drawing constructor, the folder root gets no tooltip, and expanding is left
        ' to AddFolderNodes.
        mRootNode = treeView.Nodes.Add(drawingFolder.Name)
        mRootNode.ImageKey = imageKey
        mRootNode.SelectedImageKey = imageKey
        mRootNode.Tag = drawingFolder

        AddHandler treeView.BeforeExpand, AddressOf Tree_BeforeExpand
        AddHandler treeView.AfterCheck, AddressOf Tree_AfterCheck
        AddFolderNodes(drawingFolder, mRootNode, hideEmptyFolders, expand)
    End Sub

    ''' <summary>
    ''' Fires after a batch open. The shared progress window is closed first, even when this
    ''' instance started the open and mOpening suppresses the rebuild.
    ''' </summary>
    Private Sub OnOpenDrawingsDone(ByVal cancelled As Boolean, ByVal drawingFiles As List(Of BrimeBex.AutoCAD_Select.DrawingFile))
        If mProgressBar IsNot Nothing Then mProgressBar.Dispose()
        mProgressBar = Nothing

        If mOpening = False Then
            For Each drawingFile In drawingFiles
                ' The tree node for each opened file is found through its Tag object, then its
                ' object nodes are rebuilt.
                Dim node = AutoCAD_SheetSet.SheetSet.GetNodeFromObject(drawingFile, mTree.Nodes)
                AddDrawingObjectNodes(drawingFile, node)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds object nodes for every loaded drawing at or below node. Drawings still without
    ''' objects keep their existing children.
    ''' </summary>
    Private Sub RefreshNode(ByVal node As TreeNode)
        Dim drawingFile As BrimeBex.AutoCAD_Select.DrawingFile = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFile)
        If drawingFile IsNot Nothing Then
            If drawingFile.DrawingObjects IsNot Nothing Then
                AddDrawingObjectNodes(drawingFile, node)
            End If
        Else
            For Each childNode As TreeNode In node.Nodes
                RefreshNode(childNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Progress callback for each drawing in a folder open. The ByRef cancel returns the window's
    ''' cancel button state to the caller.
    ''' </summary>
    Private Sub OnOpenDrawing(ByVal drawingFile As BrimeBex.AutoCAD_Select.DrawingFile, ByRef cancel As Boolean, ByVal index As Integer, ByVal count As Integer)
        If mProgressBar Is Nothing Then
            mProgressBar = New Toolbox.ProgressionBarX(mTree.FindForm)
            mProgressBar.Show()
        End If

        With mProgressBar
            .Title = "Open drawing ..."
            If count > 0 Then
                ' "/" is floating division, so index 3 of count 12 gives CInt(25.0) = 25. A zero
                ' count shows 100 instead of dividing by zero.
                .ProgressValue = CInt(index / count * 100)
            Else
                .ProgressValue = 100
            End If
            .Running(drawingFile.Path, .ProgressValue)
            cancel = .CancelClicked
        End With

        ' Pumps messages so the window repaints and a cancel click can register before the next
        ' drawing opens.
        If cancel = False Then Application.DoEvents()
    End Sub

    Private Sub OnWildCardChanged()
        UpdateNodes(mRootNode)
    End Sub

    ''' <summary>
    ''' Recurses through folder nodes and rebuilds object nodes under each drawing node. Only the
    ''' children of parentNode are checked, not parentNode itself.
    ''' </summary>
    Private Sub UpdateNodes(ByVal parentNode As TreeNode)
        Dim drawingFile As BrimeBex.AutoCAD_Select.DrawingFile
        For Each node As TreeNode In parentNode.Nodes
            Dim drawingFolder As BrimeBex.AutoCAD_Select.DrawingFolder = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFolder)
            drawingFile = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFile)
            If drawingFolder IsNot Nothing Then
                UpdateNodes(node)
            ElseIf drawingFile IsNot Nothing Then
                AddDrawingObjectNodes(drawingFile, node)
            End If
        Next
    End Sub

    Private Sub AddFolderNodes(ByVal drawingFolder As BrimeBex.AutoCAD_Select.DrawingFolder, ByVal parentNode As TreeNode, Optional ByVal hideEmptyFolders As Boolean = False, Optional ByVal expand As Boolean = True)
        Dim imageKey = "Folder"
        For Each subFolder In drawingFolder.SubFolders
            ' With hideEmptyFolders set, subfolders whose CountDrawings is 0 are skipped along
            ' with their whole subtree.
            If hideEmptyFolders = False OrElse subFolder.CountDrawings <> 0 Then
                Dim folderNode = parentNode.Nodes.Add(subFolder.Name)
                folderNode.ImageKey = imageKey
                folderNode.SelectedImageKey = imageKey
                folderNode.Tag = subFolder
                folderNode.ToolTipText = subFolder.Path
                ' Subfolders are always built expanded; the caller's expand flag applies only to
                ' the top folder passed in.
                AddFolderNodes(subFolder, folderNode, hideEmptyFolders, True)
            End If
        Next

        imageKey = "Drawing"
        For Each drawingFile In drawingFolder.DrawingFiles
            Dim drawingNode = parentNode.Nodes.Add(drawingFile.Name)
            drawingNode.ImageKey = imageKey
            drawingNode.SelectedImageKey = imageKey
            drawingNode.Tag = drawingFile
            drawingNode.ToolTipText = drawingFile.Path
            If drawingFile.DrawingObjects IsNot Nothing Then
                AddDrawingObjectNodes(drawingFile, drawingNode)
            Else
                ' Placeholder child for lazy loading; unlike the root placeholder it gets no
                ' "None" image key.
                drawingNode.Nodes.Add("...")
            End If
        Next

        If expand Then
            parentNode.Expand()
        Else
            ' Collapse(True) also collapses every descendant that the recursive calls just
            ' expanded.
            parentNode.Collapse(True)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until DrawingObjects is loaded. Once loaded, it replaces all children,
    ''' including a "..." placeholder or earlier object nodes, with one node per drawing object.
    ''' </summary>
    Private Sub AddDrawingObjectNodes(ByVal drawingFile As BrimeBex.AutoCAD_Select.DrawingFile, ByVal drawingNode As TreeNode)
        If drawingFile.DrawingObjects IsNot Nothing Then
            drawingNode.Nodes.Clear()
            For Each drawingObject In drawingFile.DrawingObjects
                Dim objectNode = drawingNode.Nodes.Add(drawingObject.Name)
                objectNode.Tag = drawingObject
                If mSelectTreeView IsNot Nothing Then objectNode.ImageKey = mSelectTreeView.selectOpts.ObjectImageKey
                objectNode.SelectedImageKey = objectNode.ImageKey

                Dim oldChecking As Boolean
                If mSelectTreeView IsNot Nothing Then
                    Try
                        ' Lets the select tree view adjust each new object node. An exception from
                        ' its handlers is swallowed so the remaining objects are still added.
                        mSelectTreeView.RaiseDrawingObjectAdded(drawingObject, objectNode)
                    Catch ex As Exception
                    End Try
                End If

                oldChecking = mChecking
                mChecking = True
                ' Object nodes take the drawing node's check state. Setting Checked
                ' programmatically raises AfterCheck, so Tree_AfterCheck runs for each one.
                objectNode.Checked = drawingNode.Checked
                mChecking = oldChecking
            Next

            drawingNode.Expand()

            ' A failed open marks the node red and changes its text, e.g. "(Error: msg) name".
            If drawingFile.ErrorMessage <> "" Then
                drawingNode.ForeColor = Color.Red
                drawingNode.ToolTipText = drawingFile.ErrorMessage
                drawingNode.Text = "(Error: " & drawingFile.ErrorMessage & ") " & drawingFile.Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lazy load: expanding a drawing whose objects are not loaded opens it synchronously before
    ''' the expansion goes on. The expansion is never cancelled.
    ''' </summary>
    Private Sub Tree_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        Dim drawingFile As BrimeBex.AutoCAD_Select.DrawingFile
        Dim node = e.Node
        drawingFile = TryCast(node.Tag, BrimeBex.AutoCAD_Select.DrawingFile)
        If drawingFile IsNot Nothing AndAlso drawingFile.DrawingObjects Is Nothing Then
            mOpening = True

            Dim progressBar As Toolbox.ProgressionBarX = Nothing
            ' A progress bar is started only if none is already showing. The local variable
            ' records ownership, so only a bar started here is closed here.
            If Toolbox.MessageBoxX.mProgBar Is Nothing Then
                Toolbox.MessageBoxX.StartProgressionBarX("Open drawing", drawingFile.Path, 100, -1, -1, Nothing)
                progressBar = Toolbox.MessageBoxX.mProgBar
            End If
            drawingFile.OpenAndFindObjects()
            AddDrawingObjectNodes(drawingFile, node)
            If progressBar IsNot Nothing Then Toolbox.MessageBoxX.CloseProgressBar()

            mOpening = False
        End If
    End Sub

    Private Sub Tree_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Dim node = e.Node

        ' Unchecking is ignored, and only checked nodes queue work.
        If node.Checked Then
            Dim parentNode = node
            ' Climbs toward the top. The loop stops at mRootNode, leaving it non-Nothing, or runs
            ' out of parents, which means the node belongs to another builder's tree.
            Do
                If parentNode Is mRootNode Then Exit Do
                parentNode = parentNode.Parent
            Loop While parentNode IsNot Nothing
            If parentNode Is Nothing Then Exit Sub

            If mCheckedNode Is Nothing Then
                mCheckedNode = node
                ' The idle handler is attached only when nothing is pending. Later checks in the
                ' same burst, such as a cascade of child checks, just pick the shallowest node;
                ' for example, a folder at level 1 replaces a drawing at level 2.
                AddHandler Application.Idle, AddressOf OnApplicationIdle
            Else
                If node.Level < mCheckedNode.Level Then mCheckedNode = node
            End If
        End If
    End Sub

    Private Sub OnApplicationIdle(ByVal sender As Object, ByVal e As EventArgs)
        Dim cancelled As Boolean
        ' Detached first, so the handler runs once for each queued burst.
        RemoveHandler Application.Idle, AddressOf OnApplicationIdle
        Dim checkedNode = mCheckedNode
        mCheckedNode = Nothing

        If mFolder IsNot Nothing OrElse mDrawing IsNot Nothing Then
            ' Drawings are opened only when the source that is set has a non-empty ObjectTypeName.
            If mFolder Is Nothing OrElse mFolder.ObjectTypeName <> "" Then
                If mDrawing Is Nothing OrElse mDrawing.ObjectTypeName <> "" Then
                    Dim drawingFolder = TryCast(checkedNode.Tag, BrimeBex.AutoCAD_Select.DrawingFolder)
                    Dim drawingFile = TryCast(checkedNode.Tag, BrimeBex.AutoCAD_Select.DrawingFile)

                    mOpening = True
                    If drawingFolder IsNot Nothing OrElse drawingFile IsNot Nothing Then
                        If drawingFolder IsNot Nothing Then
                            ' Only the folder open can report cancellation; a single-file open
                            ' leaves cancelled False.
                            drawingFolder.OpenAndFindObjects(cancelled)
                        Else
                            drawingFile.OpenAndFindObjects()
                        End If
                        If cancelled Then checkedNode.Checked = False
                        RefreshNode(checkedNode)
                        If checkedNode.IsVisible Then checkedNode.Expand()
                        mOpening = False

                        ' After a cancelled batch, drawings under the checked node that still have
                        ' no objects were never opened, so they are unchecked to match.
                        If cancelled Then
                            Dim drawingNodes = GetDrawingNodes(mTree, checkedNode)
                            For Each drawingNode In drawingNodes
                                drawingFile = TryCast(drawingNode.Tag, BrimeBex.AutoCAD_Select.DrawingFile)
                                If drawingFile.DrawingObjects Is Nothing Then drawingNode.Checked = False
                            Next
                        End If
                    End If
                End If
            End If
        End If

        ' Reset on every exit path, including the one where no drawing was opened.
        mChecking = False
        mOpening = False
    End Sub

#End Region    ' Private methods

#Region " IDisposable classes "

    ''' <summary>
    ''' Idempotent. It detaches the tree and source handlers attached by the constructor and
    ''' swallows failures from detaching, then drops references. Nodes already added stay in the
    ''' tree.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If mDisposed = True Then Exit Sub

        If disposing Then
            Try
                RemoveHandler mTree.BeforeExpand, AddressOf Tree_BeforeExpand
                RemoveHandler mTree.AfterCheck, AddressOf Tree_AfterCheck
            Catch ex As Exception
            End Try
            Try
                If mFolder IsNot Nothing Then
                    RemoveHandler mFolder.WildCardChanged, AddressOf OnWildCardChanged
                    RemoveHandler mFolder.OpenDrawing, AddressOf OnOpenDrawing
                    RemoveHandler mFolder.OpenDrawingsDone, AddressOf OnOpenDrawingsDone
                Else
                    RemoveHandler mDrawing.WildCardChanged, AddressOf OnWildCardChanged
                    RemoveHandler mDrawing.OpenDrawingsDone, AddressOf OnOpenDrawingsDone
                End If
            Catch ex As Exception
            End Try
        End If

        mFolder = Nothing
        mDrawing = Nothing
        mTree = Nothing
        mDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region    ' IDisposable classes

End Class    ' Class DrawingTreeBuilder
End Namespace
