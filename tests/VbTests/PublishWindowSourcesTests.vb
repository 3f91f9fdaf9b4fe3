Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports BrimeBex
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The publish window's sources, tree, fields and name formula, and title blocks,
''' driven through the window as the command shows it, once the licence check has passed. Data: the
''' sample sheet set and publish list under tests/data/sheetset, the drawings under tests/data/drawings
''' and tests/data/select. Files the tests make go to a temp folder.
''' </summary>
Public Class PublishWindowSourcesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, named with a GUID; Dispose deletes it.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "PublishWindowSourcesTests-" & Guid.NewGuid().ToString("N"))
    Private frm As frmDSTPublish
    Private failure As System.Exception
    ''' <summary>
    ''' Exceptions from window event handlers are kept here and rethrown in Dispose, so a failing
    ''' handler fails the test.
    ''' </summary>
    Private ReadOnly onError As Threading.ThreadExceptionEventHandler = Sub(s, e) failure = e.Exception

    Public Sub New()
        AddInBridge.LicenseStartup.Initialize()
        ' Data is read from tests/data directly; only files the tests create go into this folder.
        Directory.CreateDirectory(temp)
        AddHandler System.Windows.Forms.Application.ThreadException, onError
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tests that build their own form in a Using block never set frm, so frm is Nothing for
        ' them.
        If frm IsNot Nothing Then
            frm.Close()
            frm.Dispose()
        End If
        RemoveHandler System.Windows.Forms.Application.ThreadException, onError
        AcApp.DocumentManager.CloseAll()
        ' The saved drawing file list is emptied so drawings added in one test do not carry over
        ' into the next.
        AutoCAD_Select.DrawingFile.ClearSavedDrawingFiles()
        Directory.Delete(temp, True)
        If failure IsNot Nothing Then Throw New System.Exception("A window event failed", failure)
    End Sub

    ' Opens the drawings (the last one is current) and shows the window as JTBBATCHPUBLISH does; the
    ' window starts a new project on opening.
    Private Sub OpenWindow(ParamArray drawings As String())
        For Each dwg As String In drawings
            ' The False argument is the read-only flag. The last drawing opened becomes the
            ' current one.
            AcApp.DocumentManager.Open(dwg, False)
        Next
        BrimeBex.My.MySettings.Default.StartUpNewSession = True
        ' No window bounds kept from an earlier window: each opening scales the kept size up.
        BrimeBex.My.MySettings.Default.MainForm2Text = ""
        frm = New frmDSTPublish
        AcApp.ShowModelessDialog(frm)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Texts of the top-level tree nodes, one for each added source.
    ''' </summary>
    Private Function Roots() As String()
        Return frm.DstTreeView.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
    End Function

    ' A stand-in drawing in the temp folder, one record a line.
    Private Function WriteDrawing(ByVal name As String, ParamArray records As String()) As String
        Dim dwg As String = Path.Combine(temp, name)
        ' The header line, then each record on its own line ending in a line feed. Fields inside a
        ' record are separated by "|".
        File.WriteAllText(dwg, "DRAWING||pstylemode=1" & vbLf & String.Join(vbLf, records) & vbLf)
        Return dwg
    End Function

    ''' <summary>
    ''' The tail of a LAYOUT record, giving plotter, paper, plot style, type and scale. It is
    ''' appended after "LAYOUT|name|tab=n".
    ''' </summary>
    Private Const Layout As String = "|device=DWG To PDF.pc3|media=ISO_A3_(420.00_x_297.00_MM)|style=acad.ctb|type=Layout|scale=1:1"

    <Fact>
    Public Sub AddMenuItemsAddEachKindOfSourceAndARepeatedSheetSetIsRefused()
        ' B is current, and A-102 is also open so that the menu item for all open drawings has
        ' another drawing to add.
        OpenWindow(DataPath("select/Arch/A-102.dwg"), DataPath("drawings/B.dwg"))
        ' The open button shows the add menu, which is closed before the items are clicked
        ' directly.
        frm.OpenButton.PerformClick()
        Assert.True(frm.OpenContextMenu.Visible)
        frm.OpenContextMenu.Close()

        ' A publish list that cannot be read (a path with a NUL in it) gets a message.
        Dim broken As String = Path.Combine(temp, "Broken.dsd")
        File.WriteAllText(broken, "[DWF6Sheet:X]" & vbLf & "DWG=A" & ChrW(0) & ".dwg" & vbLf)
        Dim messages As New List(Of String)
        ' The answers are used in order by the items that open a dialog: sheet set, drawing,
        ' folder, publish list, the sheet set again, and the broken list. The two items for
        ' current drawings take no answer.
        Answering({DataPath("sheetset/Sample.dst"), DataPath("drawings/A.dwg"), DataPath("select/Struct"), DataPath("sheetset/Sample.dsd"), DataPath("sheetset/Sample.dst"), broken}, messages,
            Sub()
                For Each item As ToolStripMenuItem In {frm.AddSheetSetMenuItem, frm.AddDwgsMenuItem, frm.AddFolderMenuItem, frm.AddDsdMenuItem,
                                                       frm.AddCurrentMenuItem, frm.AddAllCurrentDwgsMenuItem, frm.AddSheetSetMenuItem, frm.AddDsdMenuItem}
                    item.PerformClick()
                Next
            End Sub)

        ' Roots follow the order in which items were added. B appears only once even though both
        ' current-drawing items cover it.
        Assert.Equal({"Sample Project", "A", "Struct", "Sample", "B", "A-102"}, Roots())
        ' Two messages: the repeated sheet set is refused, and the unreadable list reports an
        ' unhandled error without adding a root.
        Assert.Equal(2, messages.Count)
        Assert.Equal("SheetSet exists in TreeView", messages(0))
        Assert.StartsWith("Unhandled error: ", messages(1))
    End Sub

    <Fact>
    Public Sub DroppingASheetSetPublishListDrawingAndFolderAddsThemAndARepeatIsRefused()
        OpenWindow(DataPath("drawings/B.dwg"))

        ' Drop raises a file drop on the tree with the four kinds of source. The roots keep the
        ' dropped order.
        Drop(frm.DstTreeView, DataPath("sheetset/Sample.dst"), DataPath("sheetset/Sample.dsd"), DataPath("drawings/A.dwg"), DataPath("select/Struct"))
        Dim messages As New List(Of String)
        ' Dropping the same sheet set a second time is refused with a message.
        Answering({}, messages, Sub() Drop(frm.DstTreeView, DataPath("sheetset/Sample.dst")))

        Assert.Equal({"Sample Project", "Sample", "A", "Struct"}, Roots())
        Assert.Equal({"SheetSet exists in TreeView"}, messages)
        ' Once the tree has items, its context menu is the tree menu.
        Assert.Same(frm.TreeContextMenu, frm.DstTreeView.ContextMenuStrip)
    End Sub

    <Fact>
    Public Sub NewLoadsTheSheetSetNamedInTheCurrentDrawing()
        ' The SHEETSET record of the current drawing names the sample sheet set by its full path.
        OpenWindow(WriteDrawing("Current.dwg", "LAYOUT|L1|tab=1" & Layout, "SHEETSET|" & Path.GetFullPath(DataPath("sheetset/Sample.dst"))))

        frm.BtnNew.PerformClick()

        Assert.Equal({"Sample Project"}, Roots())
        ' Walks up to three levels under the root and keeps the nodes tagged as sheets, giving the
        ' sheet titles in tree order.
        Assert.Equal({"Cover", "Site Plan", "Ground Floor", "First Floor"}, frm.DstTreeView.Nodes(0).Nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode)().SelectMany(Function(c) {c}.Concat(c.Nodes.Cast(Of TreeNode)())))).Where(Function(n) TypeOf n.Tag Is AutoCAD_SheetSet.Sheet).Select(Function(n) n.Text).ToArray())
    End Sub

    <Fact>
    Public Sub NewWithASheetSetPathThatIsGoneShowsThePath()
        Dim gone As String = Path.Combine(temp, "Gone.dst")
        Dim dwg As String = WriteDrawing("Current.dwg", "LAYOUT|L1|tab=1" & Layout, "SHEETSET|" & gone)

        ' The window starts a new project as it opens.
        Dim messages As New List(Of String)
        ' The window is opened inside Answering because the message appears while the window
        ' starts.
        Answering({}, messages, Sub() OpenWindow(dwg))

        Assert.Empty(Roots())
        Assert.Equal({"The sheet set of the current drawing was not found: " & gone}, messages)
    End Sub

    <Fact>
    Public Sub TreeMenuChecksCollapsesRemovesAndOpensAndThePublishButtonCounts()
        Dim gone As String = Path.Combine(temp, "Gone")
        ' A copy of B is placed in a folder named Gone, which is added to the tree and then
        ' deleted partway through the test.
        Directory.CreateDirectory(gone)
        File.Copy(DataPath("drawings/B.dwg"), Path.Combine(gone, "B.dwg"))
        OpenWindow(DataPath("drawings/B.dwg"))
        Drop(frm.DstTreeView, DataPath("sheetset/Sample.dst"), DataPath("drawings/A.dwg"), gone)
        Dim tree As TreeView = frm.DstTreeView

        ' The same menu item checks everything on the first click and unchecks everything on the
        ' second.
        frm.CheckUncheckAllMenuItem.PerformClick()
        ' Four sheets in four drawings, layouts L1 and L2 of A, L3 of the folder's B.
        Assert.Equal("Publish 7 sheet(s) in 6 drawing(s)", frm.PublishButton.Text)
        frm.CheckUncheckAllMenuItem.PerformClick()
        Assert.Equal("Nothing to publish", frm.PublishButton.Text)
        Assert.False(frm.PublishButton.Enabled)

        frm.TsmCollapseAll.PerformClick()
        Assert.DoesNotContain(tree.Nodes.Cast(Of TreeNode)(), Function(n) n.IsExpanded)
        frm.TsmExpandAll.PerformClick()
        Assert.True(FindNode(tree.Nodes, "Plans").IsExpanded)

        Dim messages As New List(Of String)
        Answering({}, messages,
            Sub()
                ' Cover is a sheet inside the sheet set, not a root, so removing it is refused.
                ' Removing the root A is allowed.
                tree.SelectedNode = FindNode(tree.Nodes, "Cover")
                frm.RemoveSelectedMenuItem.PerformClick()
                tree.SelectedNode = FindNode(tree.Nodes, "A")
                frm.RemoveSelectedMenuItem.PerformClick()
                ' The folder is deleted after it was added.
                Directory.Delete(gone, True)
                ' Opening the folder after it was deleted gives the not-found message with the
                ' folder's path.
                tree.SelectedNode = FindNode(tree.Nodes, "Gone")
                frm.OpenDrawingFolderMenuItem.PerformClick()
                ' Opening the drawing of the Site Plan sheet makes A-101.dwg the current document.
                tree.SelectedNode = FindNode(tree.Nodes, "Site Plan")
                frm.OpenDrawingMenuItem.PerformClick()
            End Sub)

        Assert.Equal({"Sample Project", "Gone"}, Roots())
        Assert.Equal({"Only primary item can be removed.", "The folder '" & gone & "' was not found."}, messages)
        Assert.Equal(Path.GetFullPath(DataPath("sheetset/Sheets/A-101.dwg")), AcApp.DocumentManager.MdiActiveDocument.Name)
    End Sub

    ' The sample sheet set copied to the temp folder with its saved drawing paths pointing at the copy,
    ' as on the machine it was made on: title blocks are read from the saved paths.
    Private Function LocalSheetSet() As String
        Dim sheets As String = Path.Combine(temp, "Sample", "Sheets")
        CopyFolder(DataPath("sheetset/Sheets"), sheets)
        Dim dst As String = Path.Combine(temp, "Sample", "Sample.dst")
        ' The fixed saved prefix is rewritten to point at the copied Sheets folder, with a
        ' trailing separator, so the saved drawing paths resolve on this machine.
        File.WriteAllText(dst, File.ReadAllText(DataPath("sheetset/Sample.dst")).Replace("C:\Projects\Sample\Sheets\", sheets & Path.DirectorySeparatorChar))
        Return dst
    End Function

    <Fact>
    Public Sub SelectedSheetListsItsFieldsAClickedFieldGoesIntoTheFormulaAndPreviewShowsNames()
        ' A layout name holding a NUL: the only character this platform's file name check rejects.
        Dim nul As String = WriteDrawing("Nul.dwg", "LAYOUT|Plan|tab=1" & Layout, "LAYOUT|Bad" & ChrW(0) & "Name|tab=2" & Layout)
        OpenWindow(DataPath("drawings/B.dwg"))
        Drop(frm.DstTreeView, LocalSheetSet(), nul)
        frm.TxTitleBlockName.Text = "TB-A3"
        ' Enter (character 13) is sent through the protected OnKeyPress handler so that the title
        ' block name is applied.
        CallPrivate(frm.TxTitleBlockName, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))

        frm.DstTreeView.SelectedNode = FindNode(frm.DstTreeView.Nodes, "Site Plan")
        Dim list As ListView = frm.TxProperties
        ' Keeps only rows with a name and a value, indexed by field name.
        Dim fields As Dictionary(Of String, String) = list.Items.Cast(Of ListViewItem)().Where(Function(i) i.SubItems.Count = 2).ToDictionary(Function(i) i.Text, Function(i) i.SubItems(1).Text)
        Assert.Equal("Architectural", fields("Sheet Set Name"))
        Assert.Equal("P-1042", fields("Project Number"))
        Assert.Equal("Site Plan", fields("Sheet Title"))
        Assert.Equal("Site Plan", fields("TITLE"))
        Assert.Equal("JS", fields("Drawn By"))
        Assert.Equal("ACME Ltd", fields("Client"))
        ' The date field is named after its format and shows today's date in that format.
        Assert.Equal(Date.Today.ToString("yyyy-MM-dd"), fields("yyyy-MM-dd"))

        ' The pointer over the name of the LAYOUT field (on the screen), then a click.
        Dim row As ListViewItem = list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "LAYOUT")
        Dim target As Rectangle = row.SubItems(0).Bounds
        Dim at As Point = list.PointToScreen(New Point(target.X + 5, target.Y + target.Height \ 2))
        ' Moves the window so the point inside the LAYOUT cell lands at screen position 100,100,
        ' which keeps it on the screen.
        frm.Location = frm.Location + New Size(100 - at.X, 100 - at.Y)
        System.Windows.Forms.Application.DoEvents()
        ' The real cursor is put over the cell as well as into the mouse event, so both positions
        ' the list might read point at the LAYOUT row.
        Cursor.Position = list.PointToScreen(New Point(target.X + 5, target.Y + target.Height \ 2))
        For Each handler As String In {"OnMouseMove", "OnClick"}
            Dim args As EventArgs = If(handler = "OnClick", EventArgs.Empty, New MouseEventArgs(MouseButtons.None, 0, target.X + 5, target.Y + 2, 0))
            CallPrivate(list, handler, args)
        Next
        Assert.Equal("{LAYOUT}", frm.FormulaTextBox.Text)

        ' With preview on, node texts show the formula result. The layout whose name holds a NUL
        ' is shown in red; the other layout stays black.
        frm.PreviewFilenameCheckBox.Checked = True
        Dim tree As TreeView = frm.DstTreeView
        Assert.Equal({"G-001", "A-101", "A-201", "A-202"}, tree.Nodes(0).Nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode)().SelectMany(Function(c) {c}.Concat(c.Nodes.Cast(Of TreeNode)())))).Where(Function(n) TypeOf n.Tag Is AutoCAD_SheetSet.Sheet).Select(Function(n) n.Text).ToArray())
        Assert.Equal({"Plan", "Bad" & ChrW(0) & "Name"}, tree.Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Assert.Equal({Color.Black, Color.Red}, tree.Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.ForeColor).ToArray())
    End Sub

    <Fact>
    Public Sub TitleBlockModeMakesLayoutBlockItemsWithACountAndAsksForAMissingName()
        OpenWindow(DataPath("drawings/B.dwg"))
        Drop(frm.DstTreeView, DataPath("drawings/A.dwg"))

        frm.TxTitleBlockName.Text = "TB-A3"
        frm.ChPlotTitleBlock.Checked = True
        ' Title block mode shows one item for each layout carrying the block, written as "layout |
        ' block", and reports the count.
        Assert.Equal({"L1 | TB-A3", "L2 | TB-A3"}, frm.DstTreeView.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Assert.Equal("2 title block(s) found.", frm.LbDesc.Text)

        frm.TxTitleBlockName.Text = ""
        ' Pressing Enter with an empty name asks for the block name.
        CallPrivate(frm.TxTitleBlockName, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Equal("Type the block name of the title block.", frm.LbDesc.Text)
    End Sub

    <Fact>
    Public Sub MakeUniqueNameNumbersARepeatedNameWhateverItsCase()
        Using form As New frmDSTPublish
            Dim used As New List(Of String)
            ' The same used list is passed to every call, so each name is compared with all
            ' earlier ones regardless of case. "a" after "A" becomes "a (1)", the second "A"
            ' becomes "A (2)", and "A (1)" clashes with "a (1)", so it becomes "A (1) (1)".
            Dim names As String() = {"A", "a", "A", "A (1)"}.Select(Function(n) CStr(CallPrivate(form, "MakeUniqueName", {n, used}))).ToArray()

            Assert.Equal({"A", "a (1)", "A (2)", "A (1) (1)"}, names)
        End Using
    End Sub

    <Fact>
    Public Sub ApplyPropertiesToTemplateFillsFieldsWhateverTheirCaseAndKeepsUnknownOnes()
        Dim sheet As AutoCAD_SheetSet.Sheet = New AutoCAD_SheetSet.SheetSet(DataPath("sheetset/Sample.dst")).Root.AllSheets.First(Function(s) s.Number = "A-101")
        Using form As New frmDSTPublish
            ' The arguments are passed in an array so that the third parameter, the flag, is
            ' written back into args(2).
            Dim args As Object() = {sheet, "{sheet number}_{pdf file name}/{Client}_{Drawn By}_{nope}", False}
            Dim name As String = CStr(CallPrivate(form, "ApplyPropertiesToTemplate", args))

            ' The sheet's subset fills the PDF file name place holder; "/" becomes "-".
            Assert.Equal("A-101_Architectural-ACME Ltd_JS_{NOPE}", name)
            ' The flag stays False because the result contains no rejected character.
            Assert.False(CBool(args(2)))
        End Using
    End Sub

    <Fact>
    Public Sub SanitizeFileNameCollapsesSpacesReplacesSlashesAndFlagsANul()
        Using form As New frmDSTPublish
            ' Runs of spaces collapse to one and both slashes become "-", so "a    /  b\c" gives
            ' "a - b-c". The ByRef flag turns from True to False for this clean name.
            Dim args As Object() = {"a    /  b\c", True}
            CallPrivate(form, "SanitizeFileName", args)
            Dim nul As Object() = {"a" & ChrW(0) & "b", False}
            CallPrivate(form, "SanitizeFileName", nul)

            Assert.Equal({"a - b-c", False}, args)
            ' A NUL in the name sets the flag.
            Assert.True(CBool(nul(1)))
        End Using
    End Sub

    <Fact>
    Public Sub GroupCheckedByPathCountsCheckedItemsPerDrawingAndTagsThemWithUniqueNames()
        OpenWindow(DataPath("drawings/B.dwg"))
        Drop(frm.DstTreeView, DataPath("sheetset/Sample.dst"), DataPath("drawings/A.dwg"))
        frm.FormulaTextBox.Text = "{Project Number}"
        Dim items As TreeNode() = {"Site Plan", "Ground Floor", "L1", "L2"}.Select(Function(t) FindNode(frm.DstTreeView.Nodes, t)).ToArray()
        For Each n As TreeNode In items
            n.Checked = True
        Next

        ' groups goes in as Nothing and is filled by the method through the argument array.
        Dim groups As List(Of KeyValuePair(Of String, List(Of Object))) = Nothing
        Dim checkedItems As New List(Of Object)
        Dim args As Object() = {groups, False, checkedItems}
        CallPrivate(frm, "GroupCheckedByPath", args)
        groups = CType(args(0), List(Of KeyValuePair(Of String, List(Of Object))))

        ' Groups are keyed by drawing path in tree order. The two layouts share A.dwg, and each
        ' sheet has a drawing of its own.
        Assert.Equal({"A-101.dwg", "A-201.dwg", "A.dwg"}, groups.Select(Function(g) Path.GetFileName(g.Key)).ToArray())
        Assert.Equal({1, 1, 2}, groups.Select(Function(g) g.Value.Count).ToArray())
        Assert.Equal(4, checkedItems.Count)
        ' Layouts have no project number: the field stays in the name.
        Assert.Equal({"P-1042", "P-1042 (1)", "{PROJECT NUMBER}", "{PROJECT NUMBER} (1)"}, checkedItems.Select(Function(i) CStr(CallByName(i, "Tag", CallType.Get))).ToArray())
        ' The Publish caption counts the same four items in three drawings.
        Assert.Equal("Publish 4 sheet(s) in 3 drawing(s)", frm.PublishButton.Text)
    End Sub
End Class
