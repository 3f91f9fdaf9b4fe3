Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports BrimeBex.AutoCAD_Select
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The drawing picker of part 004 on the stand-in drawings under tests/data/select: Arch holds A-101
''' (layouts L1, L2, layers 0, WALLS, DOORS, a sheet set entry) and A-102 (layout L3), Struct holds
''' S-101 (layouts S1, S2).
''' </summary>
Public Class SelectTests
    Implements IDisposable

    ''' <summary>
    ''' Runs after each test, since xUnit disposes the test class instance after every test. It
    ''' closes all drawings the test opened without saving them, then clears DrawingFile's saved
    ''' drawing files so the next test starts with none.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Nothing is saved, so a changed sheet set path never reaches the file.
        AcApp.DocumentManager.CloseAll()
        DrawingFile.ClearSavedDrawingFiles()
    End Sub

    ''' <summary>
    ''' Builds the picker options for the tree view tests: layouts, an empty wildcard, and
    ''' checkboxes. openLater sets whether drawings are opened only when needed.
    ''' </summary>
    Private Shared Function Options(ByVal openLater As Boolean) As SelectDwgObjectOptions
        Dim o As New SelectDwgObjectOptions
        o.ObjectTypeName = "LAYOUT"
        o.ObjectNameWildCard = ""
        o.MultiSelect = True
        o.OpenDrawingLater = openLater
        Return o
    End Function

    <Fact>
    Public Sub GetAssociatedSheetSetPathSetsNewPathAndReturnsOldOne()
        ' The drawing is opened for writing (read-only False), because the call below changes its
        ' associated sheet set path.
        AcApp.DocumentManager.Open(DataPath("select/Arch/A-101.dwg"), False)

        ' With one text argument the function stores that path and returns the previous one.
        ' Called with Nothing at the next line, it only reads, which shows the new path took.
        Dim old As TypedValue = Commons.lispGetAssSheetSetPath(New ResultBuffer(New TypedValue(LispDataType.Text, "D:\New.dst")))
        Dim now As TypedValue = Commons.lispGetAssSheetSetPath(Nothing)

        Assert.Equal("C:\Projects\Select\Select.dst", old.Value)
        Assert.Equal("D:\New.dst", now.Value)
    End Sub

    <Fact>
    Public Sub SelectDrawingObjectsReturnsCheckedLayoutsPerDrawing()
        AcApp.DocumentManager.Open(DataPath("select/Arch/A-101.dwg"), False)
        Dim folder As String = DataPath("select")
        ' (folder "LAYOUT" "" T nil nil nil nil nil): checkboxes, subfolders, drawings opened at once,
        ' wildcard box shown.
        Dim args As New ResultBuffer(New TypedValue(LispDataType.Text, folder), New TypedValue(LispDataType.Text, "LAYOUT"),
                                     New TypedValue(LispDataType.Text, ""), New TypedValue(LispDataType.T_atom),
                                     New TypedValue(LispDataType.Nil), New TypedValue(LispDataType.Nil),
                                     New TypedValue(LispDataType.Nil), New TypedValue(LispDataType.Nil), New TypedValue(LispDataType.Nil))
        Dim shown As String = Nothing, filtered As String = Nothing

        ' The step records the tree twice, before and after "l*" is typed. Checking A-101 then
        ' checks both its layouts. Checking L3 alone brings in A-102 with just that layout.
        Dim res As ResultBuffer = Picking(args,
            Sub(dia, tree)
                shown = TreeText(tree.Nodes)
                ' The wildcard box commits through its filter, as Enter does.
                Dim combo As Object = Member(dia, "ComboWildcard")
                combo.Text = "l*"
                filtered = TreeText(tree.Nodes)
                FindNode(tree.Nodes, "A-101").Checked = True
                FindNode(tree.Nodes, "L3").Checked = True
            End Sub)

        Assert.Equal("select(Arch(A-101(L1,L2),A-102(L3)),Struct(S-101(S1,S2)))", shown)
        ' With "l*", S-101 keeps its node but loses S1 and S2, while L1, L2 and L3 all stay. So
        ' the filter matches these upper-case names against a lower-case pattern.
        Assert.Equal("select(Arch(A-101(L1,L2),A-102(L3)),Struct(S-101))", filtered)
        ' One list holds, for each drawing with a checked layout, its full path followed by a
        ' sublist of those layouts, in tree order. S-101 is absent because nothing under it was
        ' checked.
        Assert.Equal({"(", IO.Path.Combine(folder, "Arch", "A-101.dwg"), "(", "L1", "L2", ")",
                      IO.Path.Combine(folder, "Arch", "A-102.dwg"), "(", "L3", ")", ")"}, LispText(res))
    End Sub

    <Fact>
    Public Sub SelectDrawingObjectsOpensTheDrawingsOfACheckedFolderWhileTheDialogIsShown()
        AcApp.DocumentManager.Open(DataPath("select/Arch/A-101.dwg"), False)
        Dim folder As String = DataPath("select")
        ' (folder "LAYOUT" "L*"): checkboxes, drawings opened only when checked (on Idle).
        Dim args As New ResultBuffer(New TypedValue(LispDataType.Text, folder), New TypedValue(LispDataType.Text, "LAYOUT"),
                                     New TypedValue(LispDataType.Text, "L*"))

        ' Only the Arch folder node is checked. The result still lists both of its drawings with
        ' their layouts, so the drawings are opened and read between this check and the OK press
        ' one tick later.
        Dim res As ResultBuffer = Picking(args, Sub(dia, tree) FindNode(tree.Nodes, "Arch").Checked = True)

        Assert.Equal({"(", IO.Path.Combine(folder, "Arch", "A-101.dwg"), "(", "L1", "L2", ")",
                      IO.Path.Combine(folder, "Arch", "A-102.dwg"), "(", "L3", ")", ")"}, LispText(res))
    End Sub

    <Fact>
    Public Sub SelectDrawingObjectsInSingleSelectModeReturnsTheSelectedLayout()
        AcApp.DocumentManager.Open(DataPath("select/Arch/A-101.dwg"), False)
        Dim folder As String = DataPath("select")
        ' (folder "LAYOUT" "*" nil): no checkboxes; the selected layout is the answer.
        Dim args As New ResultBuffer(New TypedValue(LispDataType.Text, folder), New TypedValue(LispDataType.Text, "LAYOUT"),
                                     New TypedValue(LispDataType.Text, "*"), New TypedValue(LispDataType.Nil))

        ' As a user does: A-101 is expanded (its layouts are listed then) and L2 selected.
        Dim res As ResultBuffer = Picking(args,
            Sub(dia, tree)
                ' Without the expand, FindNode would return Nothing for L2 and no layout would be
                ' selected.
                FindNode(tree.Nodes, "A-101").Expand()
                tree.SelectedNode = FindNode(tree.Nodes, "L2")
            End Sub)

        ' In single-select mode the answer has the same shape as a checked one: the drawing path,
        ' then a sublist holding only the selected layout.
        Assert.Equal({"(", IO.Path.Combine(folder, "Arch", "A-101.dwg"), "(", "L2", ")", ")"}, LispText(res))
    End Sub

    ' Calls the lisp function; its dialog is modal, so it is driven from a timer ticking inside its
    ' message loop: once Shown has filled the tree, step acts on it, and at the next tick OK is pressed.
    Private Shared Function Picking(ByVal args As ResultBuffer, ByVal [step] As Action(Of Form, TreeView)) As ResultBuffer
        ' An exception thrown in the tick handler would surface in the dialog's message loop
        ' rather than here. So it is kept and rethrown once SelectObject returns.
        Dim failure As System.Exception = Nothing
        Dim ticks As Integer = 0
        ' A Windows Forms timer ticks on the UI thread, so it keeps firing inside the modal
        ' dialog's loop while SelectObject waits on it.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick,
            Sub()
                Dim dia As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "frmSelectDrawingObject" AndAlso f.Visible)
                If dia Is Nothing Then Exit Sub
                Dim tree As TreeView = dia.Controls.Find("tvLayouts", True)(0)
                ' An empty tree means Shown has not filled it yet, so the tick is not counted. For
                ' example, with empty trees at 300 and 600 ms, the step runs at 900 and OK is
                ' pressed at 1200.
                If tree.Nodes.Count = 0 Then Exit Sub
                ticks += 1
                Try
                    If ticks = 1 Then
                        [step](dia, tree)
                    Else
                        ' Pressing OK a tick after the step gives the changes it started one
                        ' interval to finish.
                        CType(dia.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End If
                Catch ex As System.Exception
                    failure = ex
                    ' Cancel ends the modal loop so SelectObject returns and the failure can be
                    ' rethrown. Without it, the test would wait on the open dialog.
                    CType(dia.Controls.Find("cmdCancel", True)(0), Button).PerformClick()
                End Try
            End Sub
        timer.Start()
        Dim res As ResultBuffer = Commons.SelectObject(args)
        timer.Stop()
        If failure IsNot Nothing Then Throw New System.Exception("Dialog step failed", failure)
        Return res
    End Function

    ' The result as text: "(" and ")" for the list marks, the values in between.
    Private Shared Function LispText(ByVal res As ResultBuffer) As String()
        ' ListBegin becomes "(", ListEnd ")", and any other value its text through CStr. A nested
        ' result thus flattens into a string array that Assert.Equal compares element by element.
        Return res.AsArray().Select(Function(v) If(v.TypeCode = LispDataType.ListBegin, "(", If(v.TypeCode = LispDataType.ListEnd, ")", CStr(v.Value)))).ToArray()
    End Function

    ' "name(child,child)" for every node, in tree order.
    Private Shared Function TreeText(ByVal nodes As TreeNodeCollection) As String
        ' Children are wrapped in parentheses by recursion, and leaves get none. A drawing whose
        ' layouts are all filtered out prints as just "S-101".
        Return String.Join(",", nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & If(n.Nodes.Count > 0, "(" & TreeText(n.Nodes) & ")", "")))
    End Function

    <Fact>
    Public Sub ShowFolderAndShowDwgRefuseTheSameRootTwice()
        Dim sel As New AutoCADSelectTreeView(New TreeView, Options(True))
        Dim msg As String = ""

        Assert.True(sel.ShowFolder(DataPath("select"), msg))
        ' The same folder a second time is refused and the reason is put in msg. A-102 lies under
        ' the shown folder yet is still accepted as its own root, so only an identical root
        ' counts, leaving two root nodes.
        Assert.False(sel.ShowFolder(DataPath("select"), msg))
        Assert.Equal("Folder already exists in TreeView.", msg)
        Assert.True(sel.ShowDwg(DataPath("select/Arch/A-102.dwg"), msg))
        Assert.False(sel.ShowDwg(DataPath("select/Arch/A-102.dwg"), msg))
        Assert.Equal("Drawing already exists in TreeView: A-102.dwg", msg)
        Assert.Equal(2, sel.TreeView.Nodes.Count)
    End Sub

    <Fact>
    Public Sub DrawingFileHidesObjectsNotMatchingItsWildcard()
        ' The wildcard "*s" keeps only names ending in S: of 0, WALLS and DOORS, the last two. The
        ' names are sorted so the check does not depend on listing order.
        Dim dwg As New DrawingFile(DataPath("select/Arch/A-101.dwg"), Nothing, "layer", "*s")

        Assert.Equal({"DOORS", "WALLS"}, dwg.DrawingObjects.Select(Function(o) o.Name).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub DrawingFolderListsDrawingsOfItsSubfoldersThroughItsFilter()
        ' The "a-*.dwg" filter keeps A-101 and A-102 but not S-101, yet Struct still appears as a
        ' subfolder. CountDrawings counts only drawings that passed. Has returns the same
        ' DrawingFile object found by path. Subfolders carry the parent's object type name.
        Dim fold As New DrawingFolder(DataPath("select"), Nothing, "LAYOUT", "", True, True, {"a-*.dwg"})

        Assert.Equal({"Arch", "Struct"}, fold.SubFolders.Select(Function(f) f.Name).ToArray())
        Assert.Equal({"A-101", "A-102"}, fold.AllDrawings.Select(Function(d) d.Name).ToArray())
        Assert.Equal(2, fold.CountDrawings)
        Assert.Same(fold.SubFolders(0).DrawingFiles(1), fold.Has(DataPath("select/Arch/A-102.dwg")))
        Assert.Equal("LAYOUT", fold.SubFolders(1).ObjectTypeName)
    End Sub

    <Fact>
    Public Sub ToStringAndFromStringRestoreRootsAndCheckMarks()
        ' The state is written by one view and read into another built with a different open
        ' option. Checking S-101 also checks S1 and S2, as the restored selection shows in tree
        ' order. Writing the restored view must give back the same text.
        Dim sel As New AutoCADSelectTreeView(New TreeView, Options(False))
        sel.ShowFolder(DataPath("select/Struct"))
        sel.ShowDwg(DataPath("select/Arch/A-102.dwg"))
        FindNode(sel.TreeView.Nodes, "S-101").Checked = True
        FindNode(sel.TreeView.Nodes, "L3").Checked = True
        Dim text As String = sel.ToString()

        Dim restored As New AutoCADSelectTreeView(New TreeView, Options(True))
        restored.FromString(text)

        Assert.Equal(DataPath("select/Struct"), restored.DrawingFolders.Single().Path)
        Assert.Equal(DataPath("select/Arch/A-102.dwg"), restored.DrawingFiles.Single().Path)
        Assert.Equal({"S-101", "S1", "S2", "L3"}, Toolbox.Treeview_Check.AllSelectedNodes(restored.TreeView).Select(Function(n) n.Text).ToArray())
        Assert.Equal(text, restored.ToString())
    End Sub

    <Fact>
    Public Sub RemoveTakesOutARootButNotANodeBelowIt()
        Dim sel As New AutoCADSelectTreeView(New TreeView, Options(True))
        sel.ShowFolder(DataPath("select"))
        Dim root As TreeNode = sel.TreeView.Nodes(0)

        ' Removing a node below the root returns False and leaves both subfolders. Removing the
        ' root node takes it out of the tree and empties DrawingFolders.
        Assert.False(sel.Remove(root.Nodes(0), True))
        Assert.Equal(2, root.Nodes.Count)
        Assert.True(sel.Remove(root, True))
        Assert.Empty(sel.TreeView.Nodes)
        Assert.Empty(sel.DrawingFolders)
    End Sub

End Class
