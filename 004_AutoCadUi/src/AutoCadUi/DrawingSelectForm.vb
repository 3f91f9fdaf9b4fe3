' Shows a dialog for choosing a folder, lists its drawings and their named objects in a tree, and
' returns the user's pick. On Load, the settings in _selectOptions set the title, hide the folder
' or wildcard rows, move the tree up into the freed space, and attach change handlers to the combo
' wrappers. A folder change calls FillTreeView. That change can come from the combo, the browse
' dialog, or the Shown event when a start folder is given. FillTreeView rebuilds
' CurrentDrawingFolder and CurrentTreeBuilder only when the path differs from the one already
' loaded. OK and Cancel set DialogResult and only hide the form, so GetSelection can still read
' the tree afterwards.
Imports Ookii.Dialogs
Imports BrimeBex.AutoCAD_Select
Imports Toolbox


Namespace AutoCadUi
Friend Class DrawingSelectForm
    ''' <summary>
    ''' Must be assigned before the form loads, because the Load handler reads every setting from
    ''' it.
    ''' </summary>
    Public _selectOptions As SelectDwgObjectOptions
    Dim ComboFolder As ComboBox_Filter
    Dim ComboWildcard As ComboBox_Filter
    Dim TreeViewCheck As Treeview_Check

    Dim CurrentDrawingFolder As DrawingFolder
    Dim CurrentTreeBuilder As DrawingTreeBuilder

    Private Sub frmSelectDrawingObject_Load(sender As Object, e As EventArgs) _
    Handles MyBase.Load

        With Me._selectOptions
            LayoutTree.CheckBoxes = .MultiSelect
            ' An empty object type name means whole drawings are picked, so the wildcard row is
            ' forced hidden by changing this form's own copy of the options.
            If .ObjectTypeName = "" Then
                Me.Text = "Select Drawing"
                _selectOptions.NoEditWildcard = True
            Else
                Me.Text = "Select " + .ObjectTypeName.ToUpper
            End If
            Me.WildcardLabel.Text = "Show " + .ObjectTypeName.ToUpper + "s have names match:"
            ' Pluralises the title in multi-select mode, for example "Select LAYOUT" becomes
            ' "Select LAYOUTs".
            If .MultiSelect Then Me.Text = Me.Text + "s"
            Me.FolderLabel.Visible = Not .NoBrowseOtherFolder
            Me.BrowseButton.Visible = Me.FolderLabel.Visible
            Me.FolderCombo.Visible = Me.FolderLabel.Visible
            Me.WildcardLabel.Visible = Not .NoEditWildcard
            Me.WildcardCombo.Visible = Not .NoEditWildcard

            '≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤
            '    ADJUST CONTROL
            '≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤≤
            If .NoBrowseOtherFolder Then
                ' d is the bottom edge of the browse button. The wildcard row and the tree move up
                ' by d, and the tree grows by d, so the tree's bottom edge stays where it was.
                Dim d As Integer = Me.BrowseButton.Top + Me.BrowseButton.Height
                With Me.WildcardLabel
                    .Top -= d
                End With
                With Me.WildcardCombo
                    .Top -= d
                End With
                With Me.LayoutTree
                    .Top -= d
                    .Height += d
                End With
            End If
            If .NoEditWildcard Then
                ' This shift is added on top of the earlier one when both rows are hidden.
                Dim d As Integer = Me.WildcardLabel.Height + Me.FolderLabel.Top
                With Me.LayoutTree
                    .Top -= d
                    .Height += d
                End With
            End If

            Me.FolderCombo.Text = .FolderPath.Trim
            Me.WildcardCombo.Text = .ObjectNameWildCard.Trim

            '≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈
            '    CREATE COMBO FILTER
            '≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈≈
            If Not .NoBrowseOtherFolder Then
                Me.ComboFolder = New ComboBox_Filter(Me.FolderCombo, False)
                AddHandler Me.ComboFolder.Changed, AddressOf Me.cbFolder_Changed
            End If

            If Not .NoEditWildcard Then
                Me.ComboWildcard = New ComboBox_Filter(Me.WildcardCombo, False)
                AddHandler Me.ComboWildcard.Changed, AddressOf Me.cbWildcard_Changed
            End If

            Me.TreeViewCheck = New Toolbox.Treeview_Check(LayoutTree)

        End With
    End Sub

    Private Sub frmSelectDrawingObject_Shown(sender As Object, e As EventArgs) _
    Handles Me.Shown
        ' Runs after Load, once the form is visible; an empty start folder leaves the tree empty
        ' until the user picks one.
        If Me._selectOptions.FolderPath <> "" Then cbFolder_Changed()
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) _
    Handles BrowseButton.Click
        Dim f As New VistaFolderBrowserDialog
        f.SelectedPath = Me.FolderCombo.Text
        If f.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Me.ComboFolder.Text = f.SelectedPath
        End If
    End Sub

    Private Sub FillTreeView()
        Dim FolderPath As String = Me.FolderCombo.Text
        Dim Cancelled As Boolean
        If Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(FolderPath) Then
            ' Reselecting the folder already loaded skips the rebuild, so the tree and its check
            ' marks are kept.
            Dim NeedToRefresh As Boolean = (Me.CurrentDrawingFolder Is Nothing) OrElse (Me.CurrentDrawingFolder.Path <> FolderPath)
            If NeedToRefresh Then
                Me.LayoutTree.Nodes.Clear()
                ' The previous builder is disposed before a new one is bound to the same tree.
                If Not Me.CurrentTreeBuilder Is Nothing Then Me.CurrentTreeBuilder.Dispose()
                FolderLabel.Text = "Folder"
                Me.CurrentDrawingFolder = New DrawingFolder(FolderPath, Nothing, Me._selectOptions.ObjectTypeName, Me.WildcardCombo.Text, Not Me._selectOptions.NoSubFolder, True, Nothing)
                Me.CurrentTreeBuilder = New DrawingTreeBuilder(Me.CurrentDrawingFolder, Me.LayoutTree, Nothing, True, Me._selectOptions.NoEmptyFolder, True)
                ' With OpenDrawingLater set, drawings are not opened or searched while the tree is
                ' built.
                If Not Me._selectOptions.OpenDrawingLater Then
                    Me.CurrentDrawingFolder.OpenAndFindObjects(Cancelled)
                End If
            End If
        Else
            'Folder not found
            Me.LayoutTree.Nodes.Clear()
            ' Clearing the folder reference makes GetSelection return an empty list.
            FolderLabel.Text = "Folder (not found)"
            Me.CurrentDrawingFolder = Nothing
            If Not Me.CurrentTreeBuilder Is Nothing Then Me.CurrentTreeBuilder.Dispose()
            Me.CurrentTreeBuilder = Nothing
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) _
    Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Returns Object() pairs of {path, List(Of String) of names}. In multi-select mode there is
    ''' one pair per drawing with checked objects. Otherwise there is at most one pair, built from
    ''' the selected node if it holds a DrawingObject. Example: selecting object "A" in D1.dwg gives
    ''' {{"D1.dwg path", {"A"}}}.
    ''' </summary>
    Public Function GetSelection() As List(Of Object)
        Dim l As New List(Of Object)
        If Me.CurrentDrawingFolder Is Nothing Then Return l

        If Me._selectOptions.MultiSelect Then
            GetObject_Recursive(Me.LayoutTree.Nodes, l)
        Else
            Dim Item As DrawingObject
            Dim ListNames As List(Of String)
            If Not Me.LayoutTree.SelectedNode Is Nothing Then
                Item = TryCast(Me.LayoutTree.SelectedNode.Tag, DrawingObject)
                If Not Item Is Nothing Then
                    ListNames = New List(Of String) From {Item.Name}
                    ' The path comes from the object's parent, not from the node itself.
                    l.Add(New Object() {Item.Parent.Path, ListNames})
                End If
            End If
        End If
        Return l
    End Function

    ''' <summary>
    ''' Descends through folder nodes. Only the direct children of a drawing-file node are checked;
    ''' the file node's own check mark is ignored.
    ''' </summary>
    Private Sub GetObject_Recursive(ByVal Nodes As TreeNodeCollection, ByVal L As List(Of Object))
        For Each Node As TreeNode In Nodes
            Dim DrawingFile As DrawingFile = TryCast(Node.Tag, DrawingFile)
            Dim DrawingFolder As DrawingFolder = TryCast(Node.Tag, DrawingFolder)
            Dim DrawingObject As DrawingObject = TryCast(Node.Tag, DrawingObject)
            If Not DrawingFile Is Nothing Then
                '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
                'PROCESS DRAWING FILE
                '---------------------------------
                Dim ListNames As New List(Of String)
                For Each t As TreeNode In Node.Nodes
                    If t.Checked Then
                        DrawingObject = TryCast(t.Tag, DrawingObject)
                        If Not DrawingObject Is Nothing Then ListNames.Add(DrawingObject.Name)
                    End If
                Next
                ' Files with nothing checked add no entry.
                If ListNames.Count > 0 Then
                    L.Add(New Object() {DrawingFile.Path, ListNames})
                End If
            ElseIf Not DrawingFolder Is Nothing Then
                GetObject_Recursive(Node.Nodes, L)
            End If
        Next
    End Sub

    Private Sub cbFolder_Changed()
        Me.FillTreeView()
    End Sub

    Private Sub cbWildcard_Changed()
        If Not Me.CurrentDrawingFolder Is Nothing Then
            ' Only passes the new text to the loaded folder object; the tree is not rebuilt here.
            Me.CurrentDrawingFolder.ObjectNameWildCard = Me.WildcardCombo.Text
        End If
    End Sub
End Class

End Namespace
