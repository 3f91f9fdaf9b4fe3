Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports BrimeBex
Imports PdfSharp.Pdf
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' Publishing in the foreground, merging and the asynchronous run with a lisp file,
''' driven through the publish window as the command shows it, once the licence check has
''' passed. Plot's activation gate is opened in this process only. Data: tests/data/drawings (A: layouts
''' L1, L2; B: L3) and the sample sheet set under tests/data/sheetset (copied to a temp folder, as the
''' publish closes and writes next to drawings). Files the tests make go to a temp folder.
''' </summary>
Public Class PublishRunTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder per test instance (the "N" format gives 32 hex digits with no hyphens), so
    ''' files from one test never meet those of another; Dispose deletes it with everything under
    ''' it.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "PublishRunTests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly outDir As String = Path.Combine(temp, "out")
    Private frm As frmDSTPublish
    Private failure As System.Exception
    ''' <summary>
    ''' Kept in a field so that RemoveHandler in Dispose gets the same delegate instance that the
    ''' constructor added; only the last exception raised on the UI thread is kept.
    ''' </summary>
    Private ReadOnly onError As Threading.ThreadExceptionEventHandler = Sub(s, e) failure = e.Exception

    Public Sub New()
        AddInBridge.LicenseStartup.Initialize()
        ' The Nothing target means a static field, shared by every window in the process; Dispose
        ' sets it back to False.
        gate.SetValue(Nothing, True)
        Directory.CreateDirectory(outDir)
        ' The drawings land at the root of temp, so A.dwg and B.dwg are found as
        ' Path.Combine(temp, "A.dwg") and Path.Combine(temp, "B.dwg") by the tests.
        CopyFolder(DataPath("drawings"), temp)
        CopyFolder(DataPath("sheetset"), Path.Combine(temp, "sheetset"))
        AddHandler System.Windows.Forms.Application.ThreadException, onError
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gate.SetValue(Nothing, False)
        ' Clearing the stored run and window keeps a later JTBBATCHPUBLISH call in the next test
        ' from finding state left by this one.
        md_Commands.async_clsRun = Nothing
        GetType(md_Commands).GetField("frm", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        If frm IsNot Nothing Then
            frm.Close()
            frm.Dispose()
        End If
        Toolbox.MessageBoxX.CloseProgressBar()
        ' ToArray takes a snapshot first, because closing a form removes it from OpenForms while
        ' the loop runs.
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
        RemoveHandler System.Windows.Forms.Application.ThreadException, onError
        AcApp.DocumentManager.CloseAll()
        ' Strings an asynchronous run queued but the test never dequeued would otherwise be run by
        ' the next test's dequeue loop.
        Autodesk.AutoCAD.Internal.CommandQueue.Clear()
        AutoCAD_Select.DrawingFile.ClearSavedDrawingFiles()
        ' Comes after CloseAll, so no open document still refers to a file in the folder being
        ' deleted.
        Directory.Delete(temp, True)
        ' Thrown last, after all cleanup has run, so a failing window event fails the test without
        ' leaving forms, documents or queued commands behind.
        If failure IsNot Nothing Then Throw New System.Exception("A window event failed", failure)
    End Sub

    ' Shows the window as JTBBATCHPUBLISH does (kept in md_Commands, where the async run finds it again)
    ' with B.dwg current, drops the sources on the tree, checks the named nodes, and picks the output
    ' folder, the PDF device and ISO A4.
    Private Sub PrepareWindow(ByVal sources As String(), ByVal checkedNodes As String())
        ' Opened before the window, so B is the current drawing; several tests check that it is
        ' still the only open document after a run.
        AcApp.DocumentManager.Open(Path.Combine(temp, "B.dwg"), False)
        BrimeBex.My.MySettings.Default.StartUpNewSession = True
        frm = New frmDSTPublish
        GetType(md_Commands).GetField("frm", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, frm)
        AcApp.ShowModelessDialog(frm)
        ' Lets the window process its pending messages, its load included, before the tree gets
        ' the dropped sources.
        System.Windows.Forms.Application.DoEvents()
        Drop(frm.DstTreeView, sources)
        ' Checking a drawing node such as "A" selects all its layouts: with "A" checked, both "A -
        ' L1.pdf" and "A - L2.pdf" are expected.
        For Each text As String In checkedNodes
            FindNode(frm.DstTreeView.Nodes, text).Checked = True
        Next
        CallPrivate(frm, "SetFolderPath", outDir)
        frm.PlottersComboBox.SelectedItem = "DWG To PDF.pc3"
        ' First throws when no paper size contains "A4", so a missing size fails during setup
        ' rather than at an assert.
        frm.PaperSizeComboBox.SelectedItem = frm.PaperSizeComboBox.Items.Cast(Of Object)().First(Function(i) i.ToString().Contains("A4"))
    End Sub

    Private Shared Function Log() As Toolbox.LogTexts
        ' A static field of the window class, read anew on each call, so it reflects the log of
        ' the latest run.
        Return CType(GetType(frmDSTPublish).GetField("_logTexts", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Toolbox.LogTexts)
    End Function

    <Fact>
    Public Sub PublishPlotsEachCheckedLayoutToAPdfOfThePaperSizeAndLogsEachDrawing()
        PrepareWindow({Path.Combine(temp, "A.dwg"), Path.Combine(temp, "B.dwg"), Path.Combine(temp, "sheetset", "Sample.dst")},
                      {"A", "B", "Ground Floor", "First Floor"})

        frm.PublishButton.PerformClick()

        ' A sheet set sheet is named "<number> - <title>" (A-201 - Ground Floor), a plain drawing
        ' layout "<drawing> - <layout>" (A - L1).
        Assert.Equal({"A - L1.pdf", "A - L2.pdf", "A-201 - Ground Floor.pdf", "A-202 - First Floor.pdf", "B - L3.pdf"},
                     Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Using pdf As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Path.Combine(outDir, "A - L2.pdf"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Assert.Equal(1, pdf.PageCount)
            ' ISO A4, turned as the layout's plot rotation (90) turns it.
            Assert.Equal({297, 210}, {CInt(pdf.Pages(0).Width.Millimeter), CInt(pdf.Pages(0).Height.Millimeter)})
        End Using
        ' A header entry with an empty status comes first; sheet set sheets are logged under their
        ' own drawing files (A-201.dwg, A-202.dwg), which come before A.dwg and B.dwg.
        Assert.Equal({"Drawings|", "A-201.dwg|Done", "A-202.dwg|Done", "A.dwg|Done", "B.dwg|Done"}, Log().Items.Select(Function(i) i.Name & "|" & i.Status).ToArray())
        ' Items(3) is the A.dwg entry in the order checked just above.
        Assert.Contains("Success.", Log().Items(3).Contents)
        ' The drawings the run opened are closed again; B was open before and stays open.
        Assert.Equal({Path.Combine(temp, "B.dwg")}, AcApp.DocumentManager.Cast(Of Autodesk.AutoCAD.ApplicationServices.Document)().Select(Function(d) d.Name).ToArray())
        Assert.True(frm.Visible)
        Assert.True(Log().Window.Visible)
    End Sub

    <Fact>
    Public Sub MergeAllInOneGivesOnePdfOfAllPagesInListOrderWithOneBookmarkPerPage()
        PrepareWindow({Path.Combine(temp, "A.dwg"), Path.Combine(temp, "B.dwg"), Path.Combine(temp, "sheetset", "Sample.dst")},
                      {"A", "B", "Ground Floor", "First Floor"})
        frm.MergePdfCheckBox.Checked = True
        frm.OpAllInOne.Checked = True
        frm.TxAllInOneFileName.Text = "All"

        frm.PublishButton.PerformClick()

        ' The plotted files are merged and deleted.
        Assert.Equal({"All.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).ToArray())
        Using pdf As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Path.Combine(outDir, "All.pdf"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Assert.Equal(5, pdf.PageCount)
            ' Bookmarks follow the same list order as the log at 376 (sheet set sheets first), not
            ' the order the sources were dropped in.
            Assert.Equal({"A-201 - Ground Floor", "A-202 - First Floor", "A - L1", "A - L2", "B - L3"}, pdf.Outlines.Select(Function(o) o.Title).ToArray())
            ' The shorter side is checked, so each page counts as A4 whichever way its layout
            ' turns it.
            Assert.All(pdf.Pages.Cast(Of PdfPage)(), Sub(pg) Assert.Equal(210, CInt(Math.Min(pg.Width.Millimeter, pg.Height.Millimeter))))
        End Using
        ' The last entry, which a failed merge turns to "Errors!" in the next test, reads Done
        ' here.
        Assert.Equal("Done", Log().Items.Last().Status)
    End Sub

    <Fact>
    Public Sub AMergedFileThatCannotBeSavedKeepsThePlottedFilesAndIsLoggedAsAnError()
        PrepareWindow({Path.Combine(temp, "A.dwg")}, {"A"})
        frm.MergePdfCheckBox.Checked = True
        frm.OpAllInOne.Checked = True
        frm.TxAllInOneFileName.Text = "All"
        ' A folder stands where the merged file goes.
        Directory.CreateDirectory(Path.Combine(outDir, "All.pdf"))

        frm.PublishButton.PerformClick()

        ' Both plotted files stay, whereas a merge that succeeds deletes them as at 395.
        Assert.Equal({"A - L1.pdf", "A - L2.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Assert.Equal("Errors!", Log().Items.Last().Status)
    End Sub

    <Fact>
    Public Sub ADrawingThatCannotBeOpenedIsLoggedAndTheCurrentDrawingIsNeitherPlottedNorClosed()
        PrepareWindow({Path.Combine(temp, "A.dwg")}, {"A"})
        ' Deleted after the tree lists A, so the file only goes missing when the run tries to open
        ' it.
        File.Delete(Path.Combine(temp, "A.dwg"))

        frm.PublishButton.PerformClick()

        Assert.Empty(Directory.GetFiles(outDir))
        ' The missing drawing counts as one error and nothing is logged for B, which was current
        ' but not checked.
        Assert.Equal({"Drawings|", "A.dwg|1 error(s)"}, Log().Items.Select(Function(i) i.Name & "|" & i.Status).ToArray())
        Assert.Equal({Path.Combine(temp, "B.dwg")}, AcApp.DocumentManager.Cast(Of Autodesk.AutoCAD.ApplicationServices.Document)().Select(Function(d) d.Name).ToArray())
    End Sub

    <Fact>
    Public Sub BackgroundJobOfAPublishListMergedBySheetSetSendsEachSheetToTheListsPdf()
        ' A .dsd publish list; its node text is the list's file name without extension, and
        ' checking it checks every sheet under it.
        PrepareWindow({Path.Combine(temp, "sheetset", "Sample.dsd")}, {"Sample"})
        frm.MergePdfCheckBox.Checked = True
        frm.OpCustom.Checked = True
        frm.OpSheetsInShSet.Checked = True
        ' Publish is not clicked here, so the window's state is captured by hand from the active
        ' document before the requests are built.
        frm.CaptureState(GetType(frmDSTPublish).GetField("_documentContext", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing).ActiveDocument)
        ' BuildPlotRequests hands its requests back through its one parameter; invoked by
        ' reflection, that value comes back in this array slot.
        Dim args As Object() = {Nothing}

        CallPrivate(frm, "BuildPlotRequests", args)

        ' Late-bound member access: each request exposes a sheets collection, and all of them are
        ' flattened into one sequence.
        Dim sheets = CType(args(0), IEnumerable).Cast(Of Object)().SelectMany(Function(core) CType(core.sheets, IEnumerable).Cast(Of Object)())
        Assert.Equal(3, sheets.Count())
        ' With merging by sheet set, every sheet of the list goes to one file named after the
        ' list's title plus ".pdf".
        Assert.All(sheets, Sub(sheet) Assert.Equal("Sample.pdf", sheet.pdfDestination))
    End Sub

    <Fact>
    Public Sub SubsetSubfoldersPutSheetPdfsUnderTheSheetSetAndSubsetFolders()
        PrepareWindow({Path.Combine(temp, "sheetset", "Sample.dst")}, {"Site Plan", "Ground Floor"})
        frm.CreateSubsetFolderCheckBox.Checked = True

        frm.PublishButton.PerformClick()

        ' Log().ToString() is the failure message, so a missing file shows the run's log; "Plans"
        ' is a subset nested inside "Architectural".
        Assert.True(File.Exists(Path.Combine(outDir, "Sample Project", "Architectural", "A-101 - Site Plan.pdf")), Log().ToString())
        Assert.True(File.Exists(Path.Combine(outDir, "Sample Project", "Architectural", "Plans", "A-201 - Ground Floor.pdf")), Log().ToString())
    End Sub

    <Fact>
    Public Sub AsyncRunLoadsTheLispInEachDrawingThenPlotsItEachStepMovedOnByTheCommand()
        ' The file name holds a space, and the load string at 476 quotes the path and uses forward
        ' slashes.
        Dim lisp As String = Path.Combine(temp, "before plot.lsp")
        File.WriteAllText(lisp, "(princ)" & vbLf)
        PrepareWindow({Path.Combine(temp, "A.dwg"), Path.Combine(temp, "B.dwg")}, {"A", "B"})
        ' A private instance field, set directly since no control is driven to choose the file.
        GetType(frmDSTPublish).GetField("_lispFilePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, lisp)

        frm.PublishButton.PerformClick()
        ' The window hides while the asynchronous run is in progress and shows again at its end
        ' (480).
        Assert.False(frm.Visible)
        ' The host runs each queued string: (load ...) is its built-in, JTBBATCHPUBLISH the command.
        Dim steps As New List(Of String)
        ' Dequeue returns Nothing once the queue is empty, which ends the loop.
        Dim line As String = Autodesk.AutoCAD.Internal.CommandQueue.Dequeue()
        Do While line IsNot Nothing
            ' Each load is recorded with the active drawing's name, which shows that the lisp runs
            ' in the drawing about to be plotted.
            steps.Add(If(line.StartsWith("(load "), line & " in " & Path.GetFileName(AcApp.DocumentManager.MdiActiveDocument.Name), line))
            ' Calling the command as the host would moves the run on by one step, which may queue
            ' further strings that this loop then reads.
            If line = "JTBBATCHPUBLISH" Then md_Commands.PublishDST()
            line = Autodesk.AutoCAD.Internal.CommandQueue.Dequeue()
        Loop

        Dim load As String = "(load """ & lisp.Replace("\", "/") & """)"
        ' Seven strings in all: one load per drawing, each followed by command steps (two after A,
        ' three after B), giving three PDFs.
        Assert.Equal({load & " in A.dwg", "JTBBATCHPUBLISH", "JTBBATCHPUBLISH", load & " in B.dwg", "JTBBATCHPUBLISH", "JTBBATCHPUBLISH", "JTBBATCHPUBLISH"}, steps)
        Assert.Equal({"A - L1.pdf", "A - L2.pdf", "B - L3.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Assert.Null(md_Commands.async_clsRun)
        Assert.True(frm.Visible)
        Assert.True(Log().Window.Visible)
        Assert.Equal({"Drawings|", "A.dwg|Done", "B.dwg|Done"}, Log().Items.Select(Function(i) i.Name & "|" & i.Status).ToArray())
    End Sub

    <Fact>
    Public Sub AsyncRunEndsWithTheNoticeWhenTheLispClosesTheLastDrawing()
        Dim lisp As String = Path.Combine(temp, "close.lsp")
        File.WriteAllText(lisp, "(princ)" & vbLf)
        PrepareWindow({Path.Combine(temp, "A.dwg")}, {"A"})
        GetType(frmDSTPublish).GetField("_lispFilePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, lisp)

        frm.PublishButton.PerformClick()
        Dim line As String = Autodesk.AutoCAD.Internal.CommandQueue.Dequeue()
        Do While line IsNot Nothing
            ' The user's lisp closes every open drawing when it is loaded.
            If line.StartsWith("(load ") Then AcApp.DocumentManager.CloseAll()
            If line = "JTBBATCHPUBLISH" Then md_Commands.PublishDST()
            line = Autodesk.AutoCAD.Internal.CommandQueue.Dequeue()
        Loop

        Assert.Null(md_Commands.async_clsRun)
        Dim entry = Log().Items.Single(Function(i) i.Name = "A.dwg")
        Assert.Equal("Cacelled!", entry.Status)
        Assert.Contains(entry.Contents, Function(c) c.StartsWith("Notice: Execution was ended prematurely"))
        ' The drawing was closed before any of its layouts was plotted, so no file is written.
        Assert.Empty(Directory.GetFiles(outDir))
    End Sub

    <Fact>
    Public Sub CancelOnTheProgressBarStopsAfterTheCurrentDrawing()
        PrepareWindow({Path.Combine(temp, "A.dwg"), Path.Combine(temp, "B.dwg")}, {"A", "B"})
        ' The user presses Cancel as soon as the progress bar shows, while the first drawing (A) is
        ' under way. Mono's timers tick at most every 15 ms, and the run is quicker: the timer is
        ' made due before the click, so it ticks when the bar first lets the window take clicks.
        Dim timer As New Timer With {.Interval = 1}
        AddHandler timer.Tick,
            Sub()
                ' Ticks before the progress bar exists, or while it is hidden, do nothing, so the
                ' click waits for the bar.
                If Toolbox.MessageBoxX.mProgBar Is Nothing OrElse Not Toolbox.MessageBoxX.mProgBar.DisplayForm.Visible Then Exit Sub
                timer.Stop()
                CType(Toolbox.MessageBoxX.mProgBar.DisplayForm.CancelButton, Button).PerformClick()
            End Sub
        timer.Start()
        ' 20 ms is longer than both the 1 ms interval and the 15 ms tick granularity, so the timer
        ' is due before the click.
        Threading.Thread.Sleep(20)

        frm.PublishButton.PerformClick()
        ' PerformClick returns only after the foreground run has ended, so the timer is no longer
        ' needed.
        timer.Dispose()

        Assert.Equal({"A - L1.pdf", "A - L2.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' B gets no log entry at all: the run stops after A has been fully plotted.
        Assert.Equal({"Drawings|", "A.dwg|Cancelled!"}, Log().Items.Select(Function(i) i.Name & "|" & i.Status).ToArray())
        Assert.Contains("Cancelled by the user.", Log().Items(1).Contents)
        Assert.True(frm.Visible)
    End Sub

    <Fact>
    Public Sub TitleBlockModePlotsEachBlocksWindowToAPdfTurnedToTheWindow()
        PrepareWindow({Path.Combine(temp, "A.dwg")}, {})
        frm.TxTitleBlockName.Text = "TB-A3"
        frm.ChPlotTitleBlock.Checked = True
        FindNode(frm.DstTreeView.Nodes, "A").Checked = True

        frm.PublishButton.PerformClick()

        Assert.Equal({"A - L1.pdf", "A - L2.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' ISO A4 turned to the landscape window of each block (420 x 297 on L1, 297 x 210 on L2),
        ' whatever the layout's own rotation.
        For Each name As String In {"A - L1.pdf", "A - L2.pdf"}
            Using pdf As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Path.Combine(outDir, name), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                ' Both files come out 297 x 210, although the two blocks' windows differ in size
                ' (420 x 297 and 297 x 210).
                Assert.Equal({297, 210}, {CInt(pdf.Pages(0).Width.Millimeter), CInt(pdf.Pages(0).Height.Millimeter)})
            End Using
        Next
        Assert.Equal({"Drawings|", "A.dwg|Done"}, Log().Items.Select(Function(i) i.Name & "|" & i.Status).ToArray())
    End Sub

    ' A run over layouts of the temp drawings, as the window makes it, plotting to ISO A4 PDFs in outDir.
    Private Function NewRun(ByVal data As clsRunData, ParamArray items As AutoCAD_Select.DrawingObject()) As clsRun
        AcApp.DocumentManager.Open(Path.Combine(temp, "B.dwg"), False)
        Dim ps As Autodesk.AutoCAD.DatabaseServices.PlotSettings = BrimeBex.Plot.NewPlotSettings(False, Nothing, "DWG To PDF.pc3")
        Autodesk.AutoCAD.DatabaseServices.PlotSettingsValidator.Current.SetCanonicalMediaName(ps, "ISO_A4_(210.00_x_297.00_MM)")
        data.OutputFolder = outDir
        ' orderitems keeps the list order, while dwgs groups items by drawing in first-seen order;
        ' l1(A), l3(B), l2(A) gives A:[l1, l2] and B:[l3], with list positions 0, 1 and 2.
        Return New clsRun With {.Parent = data, .selectedPs = ps, .orderitems = items.Cast(Of Object)().ToList(),
            .dwgs = items.GroupBy(Function(o) o.Parent.Path).Select(Function(g) New KeyValuePair(Of String, List(Of Object))(g.Key, g.Cast(Of Object)().ToList())).ToList()}
    End Function

    Private Function Layout(ByVal drawing As String, ByVal name As String, ByVal tag As String) As AutoCAD_Select.DrawingObject
        Dim file As New AutoCAD_Select.DrawingFile(Path.Combine(temp, drawing), Nothing, "LAYOUT", "", True)
        ' The tag becomes the output file name, so an empty tag makes no valid name (see 570 and
        ' 576).
        Return New AutoCAD_Select.DrawingObject(name, file) With {.Tag = tag}
    End Function

    <Fact>
    Public Sub ANameThatIsNotAValidFileNameIsLoggedAndCountedAsAnError()
        ' L1 gets an empty name and fails; L2 is plotted as "A - L2.pdf".
        Dim run As clsRun = NewRun(New clsRunData, Layout("A.dwg", "L1", ""), Layout("A.dwg", "L2", "A - L2"))

        run.Run()

        Assert.Equal({"A - L2.pdf"}, Directory.GetFiles(outDir).Select(Function(f) Path.GetFileName(f)).ToArray())
        ' Items(1) is the A.dwg entry that follows the "Drawings" header.
        Assert.Equal("1 error(s)", run.mLogs.Items(1).Status)
        Assert.Contains("Invalid output file name: ", run.mLogs.Items(1).Contents)
    End Sub

    <Fact>
    Public Sub UpdateBookMarkPutsTheFilesInListOrderAndStripsTheOrderNumbers()
        ' Entries are "position|path"; sorted by number, 2, 7, 10 give a, b, c, whereas a text
        ' sort would put "10" before "2".
        Dim args As Object() = {New List(Of String) From {"10|/o/c.pdf", "2|/o/a.pdf", "7|/o/b.pdf"}}

        CallPrivate(New clsRun, "UpdateBookMark", args)

        Assert.Equal({"/o/a.pdf", "/o/b.pdf", "/o/c.pdf"}, CType(args(0), List(Of String)))
    End Sub

    <Fact>
    Public Sub AddToGroupMapGroupsThePlottedFilesPerDrawingWithTheirListPositions()
        Dim l1 = Layout("A.dwg", "L1", "x"), l3 = Layout("B.dwg", "L3", "y"), l2 = Layout("A.dwg", "L2", "z")
        Dim run As clsRun = NewRun(New clsRunData With {.mergePDF = True}, l1, l3, l2)

        ' The group is named after the current drawing, as it is while its layouts are plotted.
        AcApp.DocumentManager.Open(Path.Combine(temp, "A.dwg"), False)
        ' The file is grouped under the current drawing (A here), and its position in orderitems
        ' is stored with it.
        CallPrivate(run, "AddToGroupMap", "/o/x.pdf", Nothing, Nothing, l1)
        CallPrivate(run, "AddToGroupMap", "/o/z.pdf", Nothing, Nothing, l2)
        AcApp.DocumentManager.Open(Path.Combine(temp, "B.dwg"), False)
        CallPrivate(run, "AddToGroupMap", "/o/y.pdf", Nothing, Nothing, l3)

        Dim map = CType(Member(run, "group_map"), Dictionary(Of String, List(Of String)))
        ' Group files sit in the output folder and are named after the drawing that was current,
        ' for example outDir\A.pdf.
        Assert.Equal({Path.Combine(outDir, "A.pdf"), Path.Combine(outDir, "B.pdf")}, map.Keys)
        ' Positions 0 and 2 are the indexes of l1 and l2 in orderitems, in the "position|path"
        ' form that UpdateBookMark sorts and strips.
        Assert.Equal({"0|/o/x.pdf", "2|/o/z.pdf"}, map(Path.Combine(outDir, "A.pdf")))
        Assert.Equal({"1|/o/y.pdf"}, map(Path.Combine(outDir, "B.pdf")))
    End Sub

End Class
