' Batch-plots a list of drawings, one layout or one title-block window per item, and can then
' merge the resulting PDF files into grouped documents with a bookmark per page. Run chooses the
' mode: when a LISP file exists it runs asynchronously, storing this instance in
' md_Commands.async_clsRun and queuing a command after each step; otherwise RunSync loops over
' dwgs directly. Both modes go through RunStarts, then RunDwgNext for each drawing, which calls
' OpenDrawingFile and then PlotDrawing, which calls RunPlot per item, and finally RunEnds. RunPlot
' records each plotted file in group_map through AddToGroupMap, and RunEnds passes that map to
' MergePDFFiles, which orders, combines and bookmarks each group.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Toolbox
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports PdfSharp.Pdf
Imports System.IO
Imports Autodesk.AutoCAD.Runtime

Namespace BrimeBex
Public Class clsRun
    ''' <summary>
    ''' Supplies the run options read here: the LISP path, the output folder, and the merge and
    ''' grouping switches.
    ''' </summary>
    Public Parent As clsRunData
    ''' <summary>
    ''' When set, every item is plotted with this page setup; when Nothing, each layout's own page
    ''' setup is used instead.
    ''' </summary>
    Public selectedPs As PlotSettings
    Public PlotUI As PlotSettingUI
    ''' <summary>
    ''' Each entry pairs a drawing path (Key) with the sheets, dsd sheets or selected drawing
    ''' objects to plot from it; the progress bar is sized from its count.
    ''' </summary>
    Public dwgs As Generic.List(Of Generic.KeyValuePair(Of String, Generic.List(Of Object))) = Nothing
    ''' <summary>
    ''' Defines the merge order: an item's position in this list becomes the numeric prefix that
    ''' AddToGroupMap puts on its file name.
    ''' </summary>
    Public orderitems As Generic.List(Of Object)
    Public mLogs As LogTexts
    ''' <summary>
    ''' Maps each target merged PDF path to the plotted files that go into it, each stored as order
    ''' index, separator and path; filled by AddToGroupMap and read by MergePDFFiles.
    ''' </summary>
    Private group_map As Dictionary(Of String, Generic.List(Of String))
    Private currentDrawing As AcadDrawing
    ''' <summary>
    ''' Counts errors for the drawing being processed; it is reset per drawing and again before
    ''' merging, and a nonzero value makes that drawing skip plotting.
    ''' </summary>
    Private errCount As Integer
    ''' <summary>
    ''' Log section for the current drawing or for the merge step, while runLog holds the messages
    ''' for the whole run.
    ''' </summary>
    Private oLog As LogText
    Private runLog As LogText
    Public [async] As Boolean = False 'when run from Bricscad, Bricscad user control contains Datagridview which doesn't respond until the end of plot (when progressbar shows 100% (total/total)). The DG view is refreshed when the Run_P is run --> become no response --> bad for GUI user experience. Set this variable to TRUE to start run in async mode (use commands to run in order to release GUI) 
    ''' <summary>
    ''' Index into dwgs of the drawing being processed; in async mode it advances only after the
    ''' plot pass.
    ''' </summary>
    Public currentIndex As Integer
    ''' <summary>
    ''' In async mode, True between the open-and-load pass and the plot pass of the same drawing.
    ''' </summary>
    Public doneloadlisp As Boolean
    Public async_done As Boolean
    Private drawingItems As Generic.List(Of Object)
    ''' <summary>
    ''' Set through OpenDrawingFile; when False, the drawing was opened by this run and PlotDrawing
    ''' closes it without saving.
    ''' </summary>
    Private wasOpen As Boolean = False
    ''' <summary>
    ''' Holds a drawing that was kept open instead of closed in async mode because it was the only
    ''' document left; RunEnds closes it.
    ''' </summary>
    Private acdoc As Autodesk.AutoCAD.ApplicationServices.Document
    Public Sub RunStarts()
        ' Command echo is turned off for the queued commands; ReSetVars in RunEnds is the matching
        ' call.
        SetVar("CMDECHO", 0)
        MessageBoxX.CloseProgressBar()
        ' The total is two steps per drawing: sync mode advances twice per drawing and async mode
        ' once per pass, so 3 drawings give a total of 6.
        MessageBoxX.StartProgressionBarX(My.Application.Info.ProductName, "", dwgs.Count * 2, -1, -1, Nothing)
        MessageBoxX.mProgBar.DisplayForm.StartPosition = FormStartPosition.CenterScreen
        ' Shown as a modeless dialog, so it does not block the host while plotting goes on.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(MessageBoxX.mProgBar.DisplayForm)
    End Sub

    Public Sub RunEnds()
        If acdoc IsNot Nothing Then
            ' acdoc holds the last drawing kept open in async mode (see PlotDrawing).
            acdoc.CloseAndDiscard()
        End If
        ReSetVars()
        MessageBoxX.CloseProgressBar()
        Try
            ' Merging runs only after all drawings are processed, so group_map then holds the
            ' files from the whole run.
            If Parent.mergePDF Then
                If group_map IsNot Nothing AndAlso group_map.Count > 0 Then
                    MergePDFFiles()
                Else ' no need to merge pdf file
                    oLog = mLogs.Add("PDF file(s)", "", False)
                    oLog.AddContent("No need to merge pdf file", False)
                    oLog.Status = "Errors!"
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            runLog.AddContent("ERROR: " & ex.Message, False)
        End Try
    End Sub

    Public Sub Run()
        mLogs = New Toolbox.LogTexts(My.Resources.MSG7, My.Resources.MSG6)
        runLog = mLogs.Add(My.Resources.MSG10, "", False)
        ' An existing LISP file switches the run to async mode, because the script has to be
        ' loaded into each drawing through a queued command and must run before plotting.
        If Parent.lispfilepath <> "" AndAlso File.Exists(Parent.lispfilepath) Then
            ' AutoLISP treats a backslash inside a string as an escape, so the path is changed to
            ' forward slashes before it is embedded in the (load ...) expression.
            Parent.lispfilepath = Parent.lispfilepath.Replace("\", "/")
            [async] = True
            currentIndex = 0
            doneloadlisp = False
            async_done = False
            RunStarts()
            ' Stored so the queued command can reach this run and continue it; it is cleared when
            ' the run ends early.
            md_Commands.async_clsRun = Me
            ' Only the first step runs here; RunDwgNext ends by queuing the command that carries
            ' the run on.
            RunDwgNext()
        Else 'not async
            RunSync()
        End If
        
    End Sub

    Public Sub RunSync()
        RunStarts()
        Try
            currentIndex = 0
            ' RunDwgNext takes its drawing by currentIndex, which this loop advances once per
            ' pass.
            For Each t In dwgs
                'select a drawingdata then process it
                RunDwgNext()
                If MessageBoxX.mProgBar.CancelClicked Then
                    ' Moving currentIndex past the end leaves every remaining drawing unprocessed.
                    currentIndex = dwgs.Count
                    Exit For '-> exit inside for ... next
                End If
                currentIndex += 1
            Next
        Catch ex As System.Exception
            runLog.AddContent("ERROR: " & ex.Message, False)
        End Try
        RunEnds()
    End Sub

    Public Sub RunDwgNext()
        ' Once past the last drawing, the command is still queued one more time, now with
        ' async_done set.
        If currentIndex >= dwgs.Count Then
            async_done = True
            ThisDocument.SendStringToExecute("JTBBATCHPUBLISH" & vbLf, True, False, True)
            Exit Sub
        End If

        Dim dwg = dwgs.Item(currentIndex)

        ' Async mode splits each drawing into two calls, told apart by doneloadlisp; sync mode
        ' handles the whole drawing in one call.
        If [async] Then
            Dim adoc = ThisDocument()
            MessageBoxX.NextStepForward(1, dwg.Key)
            If Not doneloadlisp Then 'begin new file to run, load file only, not start plot yet!
                errCount = 0 'reset error log
                runLog.AddContent(My.Resources.MSG2 & dwg.Key, False)

                oLog = mLogs.Add(System.IO.Path.GetFileName(dwg.Key), "", False)
                OpenDrawingFile(dwg)
                ' OpenDrawingFile has changed the active document, so the load goes to the drawing just
                ' opened.
                adoc = ThisDocument()
                ' Each drawing takes two passes in async mode. This pass opens the drawing and
                ' queues the script load. The plot pass comes on the next "-async", which is
                ' queued after the load, so the script has run first. A drawing that did not open
                ' gets neither.
                If errCount = 0 Then adoc.SendStringToExecute($"(load ""{Parent.lispfilepath}"")" & vbLf, True, False, True)
                ' The flag is set even when the drawing failed to open; the next pass then skips
                ' plotting, records the error count and moves on.
                doneloadlisp = True
            Else
                Try
                    If errCount = 0 Then PlotDrawing(dwg)
                    oLog.AddSectionBreak()
                Catch ex As System.Exception
                    oLog.AddContent(My.Resources.MSG4 & ex.Message, False)
                    oLog.AddSectionBreak()
                End Try
                If errCount > 0 Then
                    oLog.Status = errCount.ToString & My.Resources.MSG5
                Else
                    oLog.Status = "Done"
                End If
                ' Reset so that the next call opens the next drawing.
                doneloadlisp = False
                currentIndex += 1
            End If

            If MessageBoxX.mProgBar.CancelClicked Then
                oLog.AddContent(My.Resources.MSGCAN, False)
                oLog.Status = "Cancelled!"
                async_done = True
            End If
            adoc = ThisDocument()
            ' ThisDocument is Nothing when no document is active, for example after PlotDrawing
            ' closed the drawing it had opened.
            If adoc Is Nothing Then 'drawing was closed
                If Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Count > 0 Then
                    ' Another open document is made active so the next command has somewhere to
                    ' run.
                    Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Cast(Of Object).ElementAtOrDefault(0)
                    adoc = ThisDocument()
                Else   'force quit next doccument (if any)
                    ' With no document open there is nowhere to queue a command, so the run is
                    ' finished here.
                    async_done = True
                    RunEnds() 'last for normal user form run
                    If mLogs IsNot Nothing AndAlso Toolbox.Commons1.suppressedUI = False Then mLogs.Show(My.Application.Info.ProductName & " - Notice:", False)
                    oLog.AddContent("Notice: Execution was ended prematurely due to drawing file being closed.", False)
                    oLog.Status = "Cacelled!"
                    md_Commands.async_clsRun = Nothing
                    Exit Sub
                End If
            End If
            ' Each async call ends by queuing the command in the active document instead of
            ' looping, so control returns to the host between steps.
            adoc.SendStringToExecute("JTBBATCHPUBLISH" & vbLf, True, False, True)

        Else 'sync run
            ' Sync mode advances the progress bar twice per drawing, here and after plotting,
            ' which matches the total set in RunStarts.
            MessageBoxX.NextStepForward(1, dwg.Key)
            errCount = 0 'reset error log
            runLog.AddContent(My.Resources.MSG2 & dwg.Key, False)

            oLog = mLogs.Add(System.IO.Path.GetFileName(dwg.Key), "", False)
            Try
                OpenDrawingFile(dwg)
                ' OpenDrawingFile counts an error when the drawing did not open; the active document is
                ' then another one, which is neither plotted nor closed.
                If errCount = 0 Then PlotDrawing(dwg)
                oLog.AddSectionBreak()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oLog.AddContent(My.Resources.MSG4 & ex.Message, False)
                oLog.AddSectionBreak()
            End Try
            If errCount > 0 Then
                oLog.Status = errCount.ToString & My.Resources.MSG5
            Else
                oLog.Status = "Done"
            End If
            MessageBoxX.NextStepForward(1, dwg.Key)
            ' Cancelling is only logged here; RunSync checks the same flag and stops its loop.
            If MessageBoxX.mProgBar.CancelClicked Then
                oLog.AddContent(My.Resources.MSGCAN, False)
                oLog.Status = "Cancelled!"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Open drawing file
    ''' </summary>
    Private Sub OpenDrawingFile(dwg As Generic.KeyValuePair(Of String, Generic.List(Of Object)))
        Dim filename As String = dwg.Key.ToUpper
        ' The items are kept in drawingItems for PlotDrawing, which does not read them from its
        ' own argument.
        drawingItems = dwg.Value
        ' Reset before the call, then read by PlotDrawing to decide whether to close the drawing.
        wasOpen = False
        Dim adoc As Autodesk.AutoCAD.ApplicationServices.Document
        Try
            adoc = AutoCAD_API.GetOrOpenDocument(filename, True, wasOpen, True, "")
        Catch ex As System.Exception
            oLog.AddContent(My.Resources.MSG8 & ex.Message, False)
            errCount += 1
            ' When opening fails, the active document is left unchanged; callers test errCount
            ' before plotting.
            Exit Sub
        End Try
        ' Making the document active is what lets PlotDrawing, ThisDatabase and the queued (load
        ' ...) work on this drawing.
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument = adoc
    End Sub

    Private Sub PlotDrawing(dwg As Generic.KeyValuePair(Of String, Generic.List(Of Object)))
        Dim acad_doc = ThisDocument()
        ' The document stays locked for the whole plot, and one transaction serves every item;
        ' currentDrawing wraps that transaction so RunPlot can read layouts and page setups
        ' through it.
        Using acad_doc.LockDocument()
            Dim tr = NewTrans(Nothing)
            currentDrawing = New AcadDrawing(ThisDatabase, tr)
            Using tr
                For Each item In drawingItems
                    Try
                        oLog.AddSectionBreak()
                        ' A failing item is counted and logged, and the loop carries on with the
                        ' next item.
                        If Not RunPlot(item) Then
                            errCount += 1
                        End If
                    Catch ex As System.Exception
                        errCount += 1
                        oLog.AddContent(My.Resources.MSG8 & ex.Message, False)
                    End Try
                Next
                tr.Commit()
            End Using
        End Using
        If Not wasOpen Then
            ' In async mode the last open document is kept in acdoc instead of closed; otherwise
            ' RunDwgNext would find no document to queue the next command in and would end the
            ' run.
            If [async] AndAlso Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Count = 1 Then
                acdoc = acad_doc
                Exit Sub
            End If
            acad_doc.CloseAndDiscard()
        End If
    End Sub

    Private Function RunPlot(item As Object) As Boolean
        'collect name, handle, bound
        Dim layoutName As String
        ' pGetLayoutName also fills titleBlockName; a non-empty value means the item is plotted as
        ' a window around a title block rather than as the whole layout.
        Dim titleBlockName = "" : layoutName = frmDSTPublish.pGetLayoutName(item, titleBlockName, currentDrawing)
        Dim layout As Layout
        ' The item is one of three kinds; these casts find which kind it is, and the other two
        ' stay Nothing.
        Dim sheet = TryCast(item, AutoCAD_SheetSet.Sheet)
        Dim dsdSheet = TryCast(item, AutoCAD_SheetSet.dsdSheet)
        Dim aSelectObj = TryCast(item, AutoCAD_Select.DrawingObject)
        ' A missing layout fails the item before anything is changed.
        If currentDrawing.Layouts(OpenMode.ForRead).Contains(layoutName) = False Then
            oLog.AddContent(My.Resources.MSG18 & layoutName, False)
            Return False
        End If
        Try
            ' A failure to switch layouts is ignored, and the layout is read as CurLayout returns
            ' it.
            LayoutManager.Current.CurrentLayout = layoutName
        Catch ex As System.Exception 'no problem
        End Try
        layout = currentDrawing.CurLayout(OpenMode.ForRead)
        oLog.AddContent("In drawing file: " & currentDrawing.Database.Filename, False)
        If titleBlockName <> "" Then
            oLog.AddContent("Run plot with page setup: " & titleBlockName, False)
        Else
            oLog.AddContent("Run plot with page setup: " & layout.LayoutName, False)
        End If
        'collect layout, set current plot setting
        Dim newPs As PlotSettings
        ' Without a chosen page setup, the layout's named page setup is looked up, and a layout
        ' with no named setup copies its own settings; if the name is not found, newPs stays a
        ' fresh PlotSettings of the layout's type before ApplyAlts.
        If selectedPs Is Nothing Then 'run DIRECTLY in drawing, use current plot
            newPs = New PlotSettings(layout.ModelType)

            If layout.PlotSettingsName = "" Then
                newPs.CopyFrom(layout)
            Else
                Dim ps = Plot.GetPlotSettings(currentDrawing.Database, True, True, currentDrawing.Transaction)
                For Each nps As PlotSettings In ps
                    If nps.PlotSettingsName = layout.PlotSettingsName Then
                        newPs.CopyFrom(nps)
                        Exit For
                    End If
                Next
            End If

            'enforce to apply current settings
            Me.PlotUI.ApplyAlts(newPs)
        Else 'selectedPs <> ""
            ' A clone is made when the chosen setup's model/paper type differs from the layout's
            ' or when a title-block window is used, so the window and scale set by
            ' PlotBlockReference do not change selectedPs itself; otherwise the shared object is
            ' used as it is.
            If selectedPs.ModelType <> layout.ModelType Or titleBlockName <> "" Then
                newPs = Plot.ClonePlotsetting(selectedPs, layout, False, True)
            Else
                newPs = selectedPs
            End If
        End If

        'plot & publish
        Dim savename As String = ""
        Dim Result As Boolean = False
        Dim is_file As Boolean = False
        Dim validFileName As Boolean = True
        ' Only plot-to-file output needs a file name; it comes from the item's Tag and must pass
        ' CheckValidFileName.
        If Plot.IsPlotToFile(newPs) Then
            is_file = True
            If sheet IsNot Nothing Then
                savename = sheet.Tag
            ElseIf dsdSheet IsNot Nothing Then
                savename = dsdSheet.Tag
            ElseIf aSelectObj IsNot Nothing Then
                savename = aSelectObj.Tag
            End If
            validFileName = md_Commands.CheckValidFileName(savename)
        End If
        If validFileName Then
            If is_file Then
                oLog.AddContent("", False)
                oLog.AddContent("" & savename, False)
                Dim ofol As String = Me.Parent.OutputFolder
                ' "Same As Drawing" is a marker value of OutputFolder meaning the drawing's own
                ' folder, and subset folders are then not added.
                If ofol = "Same As Drawing" Then
                    ofol = Path.GetDirectoryName(currentDrawing.Document.Name)
                ElseIf Parent.createSubSetFolder Then
                    If sheet IsNot Nothing Then
                        ofol = Path.Combine(ofol, sheet.SubSetPath(True))
                    ElseIf dsdSheet IsNot Nothing Then
                        ofol = Path.Combine(ofol, dsdSheet.Parent.Title)
                    ElseIf aSelectObj IsNot Nothing AndAlso aSelectObj.Parent.Parent_Root IsNot Nothing Then
                        Dim root = aSelectObj.Parent.Parent_Root.Path
                        Dim sub_root = aSelectObj.Parent.Parent.Path
                        Try
                            ' When the parent path equals root, Substring reads past the end and
                            ' throws, which leaves sub_root empty and gives output\A.
                            sub_root = sub_root.Substring(root.Length + 1)
                        Catch
                            sub_root = ""
                        End Try
                        root = System.IO.Path.GetFileName(root)
                        If sub_root = "" Then
                            ofol = Path.Combine(ofol, root)
                        Else
                            ofol = Path.Combine(ofol, root, sub_root)
                        End If
                    End If
                End If
                oLog.AddContent(My.Resources.MSG19 & ofol, False)
                If Not System.IO.Directory.Exists(ofol) Then
                    System.IO.Directory.CreateDirectory(ofol)
                End If
                ' savename becomes the full output path, which is also what AddToGroupMap stores.
                savename = Path.Combine(ofol, savename)
                savename = savename.Replace("/", "\")
            End If
            Dim sourcefiles As New Generic.List(Of String)

            If titleBlockName <> "" Then
                ' A title block name here means the title block is plotted by window, which comes
                ' from a selected drawing object.
                Dim bref = TryCast(aSelectObj.XTagObject, BrefData)
                ' aSelectObj has to be set here, because its XTagObject supplies the block
                ' reference.
                Result = PlotBlockReference(bref, newPs, savename, currentDrawing, sourcefiles)
            Else
                Result = Plot.RunPlot(newPs, savename, currentDrawing.Transaction, sourcefiles, False, 1)
            End If
            oLog.AddContent("", False)
            ' sourcefiles receives the files reported for this plot, and they are logged one per
            ' line.
            For Each s In sourcefiles
                oLog.AddContent(s, False)
            Next

            ' Only plot-to-file output with merging turned on is recorded for merging.
            If is_file And Parent.mergePDF AndAlso savename.ToLower.EndsWith("") Then
                AddToGroupMap(savename, sheet, dsdSheet, aSelectObj)
            End If
        Else
            ' An invalid name skips the plot entirely and Result stays False, so the caller counts
            ' an error.
            oLog.AddContent(My.Resources.MSG20 & savename, False)
            oLog.AddContent(My.Resources.MSG21, False)
        End If
        'done
        Return Result
    End Function

    ''' <summary>
    ''' Plots the window spanned by a block reference's geometric extents, scaled to fit. The
    ''' reference is found from its stored handle through Handent; a missing handle, an object that
    ''' is not a block reference, or extents under 0.01 units in either direction fail the item.
    ''' </summary>
    Private Function PlotBlockReference(bref As BrefData, ps As PlotSettings, ByRef savename As String, drawing As AcadDrawing, sourcefiles As Generic.List(Of String)) As Boolean
        Dim Result As Boolean
        Try
            Dim br As BlockReference
            Dim id As ObjectId = Handent(bref.handle, drawing)
            If id = Nothing Then
                oLog.AddContent("", False)
                Return False
            End If
            br = TryCast(drawing.Transaction.GetObject(id, OpenMode.ForRead), BlockReference)
            If br IsNot Nothing Then
                Dim ext As Extents3d = br.GeometricExtents
                Dim minPt As Point3d = ext.MinPoint
                Dim maxPt As Point3d = ext.MaxPoint
                Dim width As Double = maxPt.X - minPt.X
                Dim height As Double = maxPt.Y - minPt.Y
                Dim plotWindow As New Extents2d(New Point2d(minPt.X, minPt.Y), New Point2d(maxPt.X, maxPt.Y))
                ' A near-zero size is rejected before any plot setting is touched; for example, a
                ' block 420 wide and 0.005 high fails here.
                If width < 0.01 OrElse height < 0.01 Then
                    oLog.AddContent("", False)
                    Return False
                End If
                ZoomWin(plotWindow.MinPoint, plotWindow.MaxPoint)
                Dim psv As PlotSettingsValidator = PlotSettingsValidator.Current
                ' Window area, window plot type and scale-to-fit are set through
                ' PlotSettingsValidator, which PlotSettings requires for these values, and
                ' Plot.SetAutoOrientation then sets the orientation.
                psv.SetPlotWindowArea(ps, plotWindow)
                psv.SetPlotType(ps, PlotType.Window)
                psv.SetStdScaleType(ps, StdScaleType.ScaleToFit)
                Plot.SetAutoOrientation(ps)
                Result = Plot.RunPlot(ps, savename, drawing.Transaction, sourcefiles, False, 1)
                Return Result
            End If
            oLog.AddContent("", False)
            Result = False
        Catch ex As System.Exception
            oLog.AddContent("" & ex.Message, False)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Centres the view between the two corners and sizes it to them: corners (0,0) and (420,297)
    ''' give a centre of (210,148.5), a width of 420 and a height of 297. A failure to set the view
    ''' is ignored, so plotting goes on from the unchanged view.
    ''' </summary>
    Public Sub ZoomWin(min2d As Point2d, max2d As Point2d)
        Dim view As New ViewTableRecord()
        view.CenterPoint = min2d + (max2d - min2d) / 2.0
        view.Height = max2d.Y - min2d.Y
        view.Width = max2d.X - min2d.X
        Try
            ThisEditor().SetCurrentView(view)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses which merged PDF a plotted file belongs to, and adds the file to that group with its
    ''' position in orderitems as a prefix.
    ''' </summary>
    Private Sub AddToGroupMap(savename As String, sheet As AutoCAD_SheetSet.Sheet, dsdSheet As AutoCAD_SheetSet.dsdSheet, aSelectObj As AutoCAD_Select.DrawingObject)
        If group_map Is Nothing Then
            group_map = New Dictionary(Of String, Generic.List(Of String))
        End If
        Dim ofol As String = Parent.OutputFolder
        ' With "Same As Drawing", the target PDF goes next to the plotted file itself.
        If ofol = "Same As Drawing" Then
            ofol = Path.GetDirectoryName(savename)
        End If
        Dim pdffile As String = ""
        ' op1PDF puts every file into one PDF named op1PDFName; otherwise sheets are grouped by
        ' sheet set, by subset (falling back to the sheet set when the sheet has no parent) or by
        ' drawing, and other items by the drawing's folder name or by drawing name.
        If Parent.op1PDF Then
            pdffile = Path.Combine(ofol, Parent.op1PDFName & ".pdf")
        Else
            If sheet IsNot Nothing Then
                If Parent.groupSheetUnderSheetSet Then
                    pdffile = sheet.Owner.Name
                ElseIf Parent.groupSheetUnderSubSet Then
                    If sheet.Parent Is Nothing Then
                        pdffile = sheet.Owner.Name
                    Else
                        pdffile = CStr(sheet.Parent.Name)
                    End If
                Else
                    pdffile = Path.GetFileNameWithoutExtension(ThisFileName(Nothing))
                End If
            ElseIf Parent.groupLayoutUnderFolder Then
                pdffile = Path.GetFileName(Path.GetDirectoryName(ThisFileName(Nothing)))
            Else
                pdffile = Path.GetFileNameWithoutExtension(ThisFileName(Nothing))
            End If
            pdffile = Path.Combine(ofol, pdffile & ".pdf")
        End If
        Dim list As Generic.List(Of String)
        Dim found As Boolean = False
        Dim index As Integer
        ' Keys are compared without regard to case, so D:\OUT\A.pdf and d:\out\a.pdf join the same
        ' group under the key that was stored first.
        For Each existing In group_map.Keys
            If existing.ToLower = pdffile.ToLower Then
                pdffile = existing
                found = True
            End If
        Next
        If found Then
            list = group_map.Item(pdffile)
        Else
            list = New Generic.List(Of String)
            group_map.Item(pdffile) = list
        End If
        index = 0
        ' The prefix is the item's index in orderitems: the third item gives "2", then MSG27, then
        ' the path.
        For Each item In orderitems
            If item Is sheet OrElse item Is aSelectObj OrElse item Is dsdSheet Then
                savename = index.ToString & My.Resources.MSG27 & savename
                Exit For
            End If
            index += 1
        Next
        list.Add(savename)
    End Sub

    Private Sub MergePDFFiles()
        'merge PDF files by group_map
        If group_map IsNot Nothing Then
            errCount = 0 'reset count error
            oLog = mLogs.Add("PDF file(s)", "", False)
            ' Each group is handled on its own: an empty list is only logged, a single file is
            ' renamed to the group's name, and two or more files are combined by CombinePDFFiles,
            ' which deletes the inputs.
            For Each pdffile In group_map.Keys
                Try
                    Dim list = group_map.Item(pdffile)
                    ' UpdateBookMark sorts the stored entries by their order prefix and replaces
                    ' list with the paths stripped of that prefix; the dictionary keeps the sorted
                    ' list that still has the prefixes.
                    UpdateBookMark(list)
                    oLog.AddSectionBreak()
                    oLog.AddContent(My.Resources.MSG16 & pdffile, False)
                    If list.Count = 0 Then 'no file to merge?
                        oLog.AddContent(My.Resources.MSG22, False)
                    ElseIf list.Count = 1 Then 'only one?
                        oLog.AddContent(My.Resources.MSG23 & list.Item(0), False)
                        Try
                            ' A single file that is already at the target path is left in place.
                            If list.Item(0).ToLower <> pdffile.ToLower Then
                                ' File.Move fails when the destination exists, so an older target
                                ' file is deleted first.
                                If System.IO.File.Exists(pdffile) Then
                                    oLog.AddContent(My.Resources.MSG24, False)
                                    System.IO.File.Delete(pdffile)
                                End If
                                System.IO.File.Move(list.Item(0), pdffile)
                            End If
                        Catch ex As System.Exception
                            errCount += 1
                            oLog.AddContent(My.Resources.MSG25 & ex.Message, False)
                        End Try
                    Else
                        oLog.AddContent(My.Resources.MSG4, False)
                        oLog.AddContent(My.Resources.MSG17, False)
                        oLog.AddContent(My.Resources.MSG4, False)
                        For Each li In list
                            oLog.AddContent(My.Resources.MSG14 & li, False)
                        Next
                        If Not CombinePDFFiles(pdffile, list, True) Then errCount += 1
                    End If
                Catch ex As System.Exception
                    errCount += 1
                    oLog.AddContent(My.Resources.MSG8 & ex.Message, False)
                End Try
            Next
            If errCount > 0 Then
                oLog.Status = "Errors!"
            Else
                oLog.Status = "Done"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorts the entries by the number before the MSG27 separator, read with Val, then builds a new
    ''' list of the text after the separator's first character and returns it through the ByRef
    ''' parameter; for example, entries prefixed 2 and 0 come out in the order 0, 2.
    ''' </summary>
    Private Sub UpdateBookMark(ByRef input As Generic.List(Of String))
        ' The sort works in place on the caller's list object, before input is reassigned.
        input.Sort(Function(ByVal y As String, ByVal x As String)
                       Dim index_sp = y.IndexOf(My.Resources.MSG27)
                       Dim index_sp2 = x.IndexOf(My.Resources.MSG27)
                       Dim yi = CType(Val(y.Substring(0, index_sp)), Integer)
                       Dim xi = CType(Val(x.Substring(0, index_sp2)), Integer)
                       Return yi.CompareTo(xi)
                   End Function)
        Dim list As New Generic.List(Of String)
        For Each i In input
            Dim index_sp = i.IndexOf(My.Resources.MSG27)
            list.Add(i.Substring(index_sp + 1))
        Next
        input = list
    End Sub

    ''' <summary>
    ''' Appends every page of each readable source file, in list order, to a new document, records
    ''' one bookmark name per page (the source file name without extension), saves to targetPDF and
    ''' then, if asked, deletes the sources whose pages were copied. Missing or unreadable sources
    ''' are logged and skipped; a failure to save returns False.
    ''' </summary>
    Public Function CombinePDFFiles(targetPDF As String, sourcePDFFiles As Generic.List(Of String), Optional deleteSourceFiles As Boolean = True) As Boolean
        'references: http://www.pdfsharp.net/wiki/Combining_c_samples.ashx
        Dim outputPDFDoc As New PdfDocument
        Dim bookmarks As New Generic.List(Of String)
        Dim copiedFiles As New Generic.List(Of String)
        Try
            Using outputPDFDoc
                'Load input PDF file
                For Each inputPDFFile In sourcePDFFiles
                    If File.Exists(inputPDFFile) Then
                        Dim inputPDFDoc As PdfDocument = Nothing
                        Try
                            ' PdfSharp requires Import mode for pages that are to be added to
                            ' another document.
                            inputPDFDoc = PdfSharp.Pdf.IO.PdfReader.Open(inputPDFFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                        Catch ex As System.Exception
                            oLog.AddContent("Invalid file: " & inputPDFFile & ". ERROR: " & ex.Message, False)
                            inputPDFDoc = Nothing
                        End Try
                        Dim bookmark = System.IO.Path.GetFileNameWithoutExtension(inputPDFFile)
                        If inputPDFDoc IsNot Nothing Then
                            Try
                                Using inputPDFDoc
                                    'copy all pages
                                    For Each page As PdfPage In inputPDFDoc.Pages
                                        outputPDFDoc.AddPage(page)
                                        ' One name is added per page, so bookmarks stays aligned
                                        ' with the output pages by index.
                                        bookmarks.Add(bookmark)
                                    Next
                                End Using
                                copiedFiles.Add(inputPDFFile)
                            Catch ex As System.Exception
                                oLog.AddContent("Copy page errors: " & inputPDFFile & ". ERROR: " & ex.Message, False)
                            End Try
                        End If
                    Else
                        oLog.AddContent("No file found: " & inputPDFFile, False)
                    End If
                Next
                FillBookMarks(outputPDFDoc, bookmarks)
                outputPDFDoc.Save(targetPDF)
            End Using
            ' A source file is deleted only once the merged file is saved, and only when its
            ' pages were copied.
            If deleteSourceFiles Then
                For Each inputPDFFile In copiedFiles
                    Try
                        System.IO.File.Delete(inputPDFFile)
                    Catch ex As System.Exception
                        oLog.AddContent("Could not delete input file: " & inputPDFFile & ". ERROR: " & ex.Message, False)
                    End Try
                Next
            End If
            Return True
        Catch ex As System.Exception
            oLog.AddContent(My.Resources.MSG8 & ex.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds one outline entry per page, named from userNames by page position; a page without a
    ''' name gets MSG26 plus its index, and a single-page document gets no bookmarks.
    ''' </summary>
    Private Shared Sub FillBookMarks(doc As PdfDocument, userNames As Generic.List(Of String))
        'tạo bookmarks
        If doc.Pages.Count >= 2 Then
            Dim i As Integer = 0
            For Each pg In doc.Pages
                Dim userName As String
                Try
                    userName = userNames.Item(i)
                Catch
                    userName = My.Resources.MSG26 & i.ToString
                End Try
                i += 1
                doc.Outlines.Add(userName, pg, True)
            Next
        End If
    End Sub

End Class
End Namespace
