' Runs the publish dialog's working side. It checks the chosen drawings, plot setting, file name
' and output folder. It then publishes in one of two ways: inside AutoCAD through clsRun, or by
' writing a JSON job file of clsRun2Core requests and launching an external program. It copies the
' controls to and from the project document's RunData and saves them in application settings. It
' debounces the file-name preview with a timer and follows AutoCAD document events to switch
' NoAcadDocMode. `_isPublishing` is the shared flag: RestoreState and publishing set it so that
' page-setup and document-change handlers do not reload the page-setup database halfway through.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Toolbox
Namespace BrimeBex
Partial Public Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compares names case-insensitively by storing and testing upper-cased names. On a clash it
    ''' appends the suffix pair around an increasing counter until the result is free. Example: if
    ''' "A" and "A" plus open-1-close are already in the list, the counter reaches 2 and the result
    ''' is "A" plus open-2-close. The returned name is added to the list, so the list is changed and
    ''' later calls treat it as taken.
    ''' </summary>
    Private Function MakeUniqueName(ByVal name As String, ByVal usedNames As List(Of String)) As Object
        Dim counter = 0
        If usedNames.Contains(name.ToUpper) Then
            Dim candidate As String
            Do
                counter = counter + 1
                candidate = name + Resources.LabelStrings.UniqueSuffixOpen + counter.ToString + Resources.LabelStrings.UniqueSuffixClose
            Loop While usedNames.Contains(candidate.ToUpper)
            name = candidate
        End If
        usedNames.Add(name.ToUpper)
        Return name
    End Function

    ''' <summary>
    ''' The two radio buttons share this handler. Grouping options can be edited only under the
    ''' custom layout, and the single-file name only under the all-in-one layout.
    ''' </summary>
    Private Sub SyncOptionStates(sender As Object, e As EventArgs) Handles OpAllInOne.CheckedChanged, OpCustom.CheckedChanged
        GrDrawingsOptions.Enabled = OpCustom.Checked
        GrSheetSetOptions.Enabled = OpCustom.Checked
        TxAllInOneFileName.Enabled = OpAllInOne.Checked
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order, and each failure shows a message and returns with the form
    ''' still visible. After the checks, the code either runs the publish in this process, or writes
    ''' a job file for the external program when background publishing is checked.
    ''' </summary>
    Private Sub OnPublishClick(sender As Object, e As EventArgs) Handles PublishButton.Click
        OnBeforePublish(ChPDFSHX, Nothing)
        If TreeviewAcadSelect.CountDrawings = 0 Or _drawingPath = Resources.LabelStrings.EmptyValue Then
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.NoDrawingsMessage)
            Return
        End If

        Try
            ' Any exception from building the plot setting is reported with one generic message
            ' instead of its own text.
            _selectedPlotSettings = _plotSettingUi.SelectedPlotSetting(True)
        Catch ex As Exception
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.PlotSettingErrorMessage)
            Return
        End Try

        ' A missing plot setting passes this check; only a configuration named with the NoneName
        ' label stops the publish.
        If _selectedPlotSettings IsNot Nothing Then
            If _selectedPlotSettings.PlotConfigurationName = Resources.LabelStrings.NoneName Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.NoPlotterMessage)
                Return
            End If
        End If

        ' RunData must be refreshed before either path runs. The background branch copies page
        ' setup, plotter, paper size and plot style overrides from RunData, not from the combo
        ' boxes.
        CaptureState(_documentContext.ActiveDocument)
        ' Records the current formula in the field text box's saved list; SaveSettings later joins
        ' that list into SavedFormulas.
        _fieldTextBox.AddSaveText(FormulaTextBox.Text)

        ' The single-file name is checked only when merging is on and the all-in-one layout is
        ' chosen, since it is not used otherwise.
        If MergePdfCheckBox.Checked AndAlso OpAllInOne.Checked Then
            If Not md_Commands.CheckValidFileName(TxAllInOneFileName.Text) Then
                md_Commands.MessageBoxShow(Resources.LabelStrings.InvalidFileNameMessage)
                Return
            End If

        End If

        ' The folder value is one of three things: one of the two per-drawing options (resolved
        ' once drawings are known), the invalid-folder marker, the EmptyValue label, or a real
        ' path. EmptyValue means the current drawing's folder, so that drawing must exist on disk.
        _outputFolder = GetSelectedFolder()
        If Not (_outputFolder = Resources.LabelStrings.FirstDrawingFolderOption OrElse _outputFolder = Resources.LabelStrings.EachDrawingFolderOption) Then
            If _outputFolder = Resources.LabelStrings.InvalidFolderOption Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.InvalidFolderMessage)
                Return
            ElseIf _outputFolder = Resources.LabelStrings.EmptyValue AndAlso Not DocumentFileExists(Commons1.ThisDocument) Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.UnsavedDocumentMessage)
                Return
            ElseIf _outputFolder = Resources.LabelStrings.EmptyValue Then
                _outputFolder = IO.Path.GetDirectoryName(Commons1.ThisDocument.Name)
            ElseIf Not IO.Directory.Exists(_outputFolder) Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.FolderNotFoundMessage)
                Return
            End If
        End If

        If Not ChPublishInBackground.Checked Then
            Dim publishRun As clsRun
            ' Parent is the active document's RunData, so the run sees the settings captured above
            ' and the output folder set at the end of this block.
            publishRun = New clsRun() With {.Parent = _documentContext.ActiveDocument.RunData}
            With publishRun

                .orderitems = New List(Of Object)
                ' Fills `.dwgs` and the order list from the checked tree items; `.dwgs(0).Key`
                ' below is read as the first drawing's path.
                GroupCheckedByPath(.dwgs, False, .orderitems)
                ' The first-drawing option becomes that drawing's directory here. The each-drawing
                ' option is passed through unchanged in Parent.OutputFolder.
                If _outputFolder = Resources.LabelStrings.FirstDrawingFolderOption Then
                    _outputFolder = IO.Path.GetDirectoryName(.dwgs(0).Key)
                End If

                .mLogs = _logTexts
                .PlotUI = _plotSettingUi
                .selectedPs = _selectedPlotSettings
                .Parent.OutputFolder = _outputFolder
            End With
            ' The flag mutes the page-setup and document-change handlers while the run switches
            ' documents. The form is hidden and AutoCAD's window focused for the duration.
            _isPublishing = True
            Application.MainWindow.Focus()
            Hide()
            publishRun.Run()
            ' The run's log replaces the form's log, so the log button now has something to show.
            _logTexts = publishRun.mLogs
            PreLogButton.Enabled = True
            ' An asynchronous run leaves the form hidden and returns at once. A synchronous run
            ' falls through to the background check, which is false here, so it lands in the Else
            ' branch that clears the flag and shows the form again.
            If publishRun.async = True Then
                _isPublishing = False
                Return
            End If
        End If

        If ChPublishInBackground.Checked Then
            ' While this job file exists, an earlier background job is treated as pending.
            ' Publishing is refused and the application folder is opened in the shell so the user
            ' can see the file.
            Dim jobFilePath = IO.Path.Combine(clsRun2Core.GetAppFolderPath(), clsRun2Core.inputjson_all_filepath)
            If IO.File.Exists(jobFilePath) Then
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.JobPendingMessageStart + jobFilePath + Resources.LabelStrings.JobPendingMessageEnd)
                Process.Start(clsRun2Core.GetAppFolderPath())
                Return
            End If

            Dim requests As New List(Of clsRun2Core)
            Dim consolePath As String
            ' Reads the AutoCAD folder through a late-bound property get and looks for the console
            ' program there. If it is not found, the fixed path held by clsRun2Core is used.
            consolePath = IO.Path.Combine(CStr(CallByName(Application.AcadApplication, Resources.LabelStrings.AppFolderPropertyName, CallType.Get)), Resources.LabelStrings.ConsoleFileName)
            If Not IO.File.Exists(consolePath) Then
                consolePath = clsRun2Core.accoreconsoleFilePath
            End If

            ' Fills one request per drawing; `requests(0)` below relies on at least one request
            ' being built.
            BuildPlotRequests(requests)

            ' The each-drawing option is left unchanged here because the loop below resolves it
            ' separately for every request.
            If _outputFolder = Resources.LabelStrings.FirstDrawingFolderOption Then
                _outputFolder = IO.Path.GetDirectoryName(requests(0).drawingpath)
            ElseIf _outputFolder = Resources.LabelStrings.EachDrawingFolderOption Then
            End If

            For Each core As clsRun2Core In requests
                core.accoreconsole = consolePath
                ' With the each-drawing option, every sheet goes beside its own drawing and its
                ' subfolders are cleared. Otherwise all sheets share the single resolved folder
                ' and keep their subfolders.
                If _outputFolder = Resources.LabelStrings.EachDrawingFolderOption Then
                    Dim drawingFolder = IO.Path.GetDirectoryName(core.drawingpath)
                    For Each sheet In core.sheets
                        sheet.outputfolder = drawingFolder
                        sheet.subfolders = Resources.LabelStrings.EmptyValue
                    Next
                Else
                    For Each sheet In core.sheets
                        sheet.outputfolder = _outputFolder
                    Next
                End If
            Next

            For Each core As clsRun2Core In requests
                core.PDFSHX = ChPDFSHX.Checked
                core.PlotStamp = PlotStampCheckBox.Checked
                ' Index 0 in each override combo means no override, so the matching request field
                ' is left unset. For the page-setup drawing, index 0 means the current file name.
                If PageSetupComboBox.SelectedIndex > 0 Then
                    If DwgForPageSetupComboBox.SelectedIndex = 0 Then
                        core.PageSetupDrawing = Commons1.ThisFileName(Nothing)
                    Else
                        core.PageSetupDrawing = _documentContext.ActiveDocument.RunData.PageSetupDrawing
                    End If

                    core.PageSetup = _documentContext.ActiveDocument.RunData.PageSetup
                End If

                If PlottersComboBox.SelectedIndex > 0 Then
                    core.AltPlotter = _documentContext.ActiveDocument.RunData.AltPlotter
                End If

                If PaperSizeComboBox.SelectedIndex > 0 Then
                    core.AltPaperSize = _documentContext.ActiveDocument.RunData.AltPaperSize
                End If

                If PlotStyleComboBox.SelectedIndex > 0 Then
                    core.AltPlotStyle = _documentContext.ActiveDocument.RunData.AltPlotStyle
                End If
            Next

            ' The whole list is written to the job file. Its presence is what the pending-job
            ' check above looks for.
            clsRun2Core.JasonSerialize_ToFile(requests, GetType(List(Of clsRun2Core)), jobFilePath, Newtonsoft.Json.Formatting.Indented)

            '2- run external application
            Dim appPath As String
            ' The external program is looked for in the add-in's own folder, not in AutoCAD's.
            appPath = IO.Path.Combine(My.Application.Info.DirectoryPath, clsRun2Core.externalappname)
            If IO.File.Exists(appPath) Then
                Try
                    ' Started without arguments; it is expected to find its work in the job file.
                    Process.Start(New ProcessStartInfo(appPath, Resources.LabelStrings.EmptyValue) With {.UseShellExecute = False, .WindowStyle = ProcessWindowStyle.Normal})
                Catch ex As Exception
                    ' The job file is deleted when the launch fails, so the next publish is not
                    ' blocked by the pending-job check.
                    IO.File.Delete(jobFilePath)
                    AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.LaunchErrorMessage + ex.Message)
                End Try
            Else
                ' The job file is removed for the same reason when the program is missing.
                IO.File.Delete(jobFilePath)
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.FileNotFoundMessageStart + appPath + Resources.LabelStrings.FileNotFoundMessageEnd)
                Return
            End If
        Else
            ' Reached only when background publishing is off, that is, after a synchronous
            ' in-process run.
            _isPublishing = False
            Show()
            ' The log window is shown only when the shared suppressed-UI flag is off.
            If _logTexts IsNot Nothing AndAlso Not Toolbox.Commons1.suppressedUI Then
                _logTexts.Show(My.Application.Info.ProductName + Resources.LabelStrings.LogTitleSuffix, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on each timer tick but acts only after at least 333 ms without typing. It then stops
    ''' and disposes the timer and clears the field, so the next text change builds a new timer.
    ''' Finally it refreshes the tree node names.
    ''' </summary>
    Private Sub CheckRefreshDelay()
        If _previewTimer IsNot Nothing AndAlso (Now - _lastChangeTime).TotalMilliseconds >= 333 Then
            RemoveHandler _previewTimer.Elapsed, Sub(timerSender As Object, args As System.Timers.ElapsedEventArgs) CheckRefreshDelay()
            _previewTimer.Stop()
            _previewTimer.Dispose()
            _previewTimer = Nothing
            UpdateTreeNodeText(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Debounces the preview. Every change stamps `_lastChangeTime`, but a timer is created only
    ''' when none is running. Example: keys at 0, 200 and 400 ms start one timer. Its tick at 500 ms
    ''' sees 100 ms of quiet and waits. The tick at 1000 ms sees 600 ms, which is at least 333, and
    ''' refreshes.
    ''' </summary>
    Private Sub OnFilenameTextChanged(sender As Object, e As EventArgs) Handles FormulaTextBox.TextChanged
        If PreviewFilenameCheckBox.Checked Then
            ' Both sides are compared upper-cased, so a change of letter case alone does not
            ' restart the preview.
            If _previewedFormula <> FormulaTextBox.Text.ToUpper Then
                _lastChangeTime = Now
                If _previewTimer Is Nothing OrElse Not _previewTimer.Enabled Then
                    ' Elapsed is raised on the window's thread, which owns the field and the tree.
                    _previewTimer = New System.Timers.Timer With {.SynchronizingObject = Me}
                    AddHandler _previewTimer.Elapsed, Sub(timerSender As Object, args As System.Timers.ElapsedEventArgs) CheckRefreshDelay()
                    _previewTimer.Start()
                    _previewTimer.Interval = 500
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no log yet, the button is also disabled so it cannot be clicked again for nothing.
    ''' </summary>
    Private Sub OnShowLogClick(sender As Object, e As EventArgs) Handles PreLogButton.Click
        If _logTexts Is Nothing Then
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.NoLogMessage)
            PreLogButton.Enabled = False
            Return
        End If

        _logTexts.Show(My.Application.Info.ProductName + Resources.LabelStrings.LogTitleSuffix, False)
    End Sub

    ''' <summary>
    ''' Restores control values from the saved form text first, then rebuilds the folder list before
    ''' adding saved folders. This keeps the fixed folder options at the start of the list.
    ''' </summary>
    Private Sub LoadSettings()
        Commons2.LoadFromText(Me, My.MySettings.Default.MainForm2Text, Nothing)
        PopulateFolderOptions()

        ' Saved entries are split on a literal "|". SaveOutputFolders joins them with the
        ' ItemSeparator label, so the two must match for the values to survive a round trip.
        ' Entries equal to EmptyValue are skipped.
        If My.Settings.OutputFolders <> Resources.LabelStrings.EmptyValue Then
            Dim folders As String() = My.Settings.OutputFolders.Split(CChar("|"))
            For Each folder In folders
                If folder <> Resources.LabelStrings.EmptyValue Then
                    OutputFolderComboBox.Items.Add(folder)
                End If
            Next
        End If

        If My.Settings.DrawingPathForPageSetup <> Resources.LabelStrings.EmptyValue Then
            Dim drawingPaths As String() = My.Settings.DrawingPathForPageSetup.Split(CChar("|"))
            For Each drawingPath In drawingPaths
                ApplyDrawingPath(drawingPath)
            Next
        End If

        ' Falls back to the first item when the saved text matched no entry.
        If DwgForPageSetupComboBox.SelectedIndex < 0 Then DwgForPageSetupComboBox.SelectedIndex = 0
        If OutputFolderComboBox.SelectedIndex < 0 Then OutputFolderComboBox.SelectedIndex = 0

        _folderToolTip.SetToolTip(OutputFolderComboBox, OutputFolderComboBox.Text)
        LoadSelectedDatabase()

        ' Each radio pair is rebuilt from the saved member so that exactly one option in the pair
        ' ends up checked.
        OpSheetsInDwgName.Checked = Not OpSheetsInSubSet.Checked
        OpLayoutsInDwgName.Checked = Not OpLayoutsInFolderName.Checked

        If My.Settings.Maximized Then
            WindowState = FormWindowState.Maximized
        End If

        OpCustom.Checked = Not OpAllInOne.Checked
        ' Refreshes controls that depend on the restored values: the merge group, the log button,
        ' the search results and the tree selections.
        UpdateMergeOptions(Nothing, Nothing)
        PreLogButton.Enabled = (_logTexts IsNot Nothing)
        OnSearchTextChanged(Nothing, Nothing)
        EnsureSelections()
    End Sub

    ''' <summary>
    ''' Only the listed controls go into the saved form text. Formulas are joined with the
    ''' NewLineText label and trimmed; the lists, the maximized flag and the save call follow.
    ''' </summary>
    Private Sub SaveSettings()
        Dim savedControls As New List(Of Control) From {TxProperties, PlotStyleComboBox, PlottersComboBox, PageSetupComboBox, PaperSizeComboBox, OutputFolderComboBox, DwgForPageSetupComboBox, ChStartUp}

        My.MySettings.Default.MainForm2Text = Commons2.SaveToText(Me, savedControls)

        If _fieldTextBox IsNot Nothing Then
            Dim formulas = Resources.LabelStrings.EmptyValue
            For Each savedText In _fieldTextBox.mSavedTexts
                formulas = formulas + Resources.LabelStrings.NewLineText + savedText
            Next
            My.MySettings.Default.SavedFormulas = formulas.Trim
        End If

        SaveOutputFolders()
        SavePageSetupPaths()
        My.Settings.Maximized = (WindowState = FormWindowState.Maximized)
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Starts at index 3, assuming the entries in indexes 0 to 2 are the fixed options that
    ''' LoadSettings puts back. The count stops after nine entries, each followed by a separator.
    ''' Example: with 15 items, indexes 3 to 11 are saved.
    ''' </summary>
    Private Sub SaveOutputFolders()
        Dim result = Resources.LabelStrings.EmptyValue
        Dim count = 0

        For index = 3 To OutputFolderComboBox.Items.Count - 1
            result = result + OutputFolderComboBox.Items(index) + Resources.LabelStrings.ItemSeparator

            count += 1
            If count > 8 Then Exit For
        Next

        My.Settings.OutputFolders = result
    End Sub

    ''' <summary>
    ''' Index 0 is the current-drawing choice and is not saved. At most nine drawing paths are
    ''' stored, each followed by a separator.
    ''' </summary>
    Private Sub SavePageSetupPaths()
        Dim result = Resources.LabelStrings.EmptyValue
        Dim count = 0

        For index = 1 To DwgForPageSetupComboBox.Items.Count - 1
            result = result + DwgForPageSetupComboBox.Items(index) + Resources.LabelStrings.ItemSeparator

            count += 1
            If count > 8 Then Exit For
        Next

        My.Settings.DrawingPathForPageSetup = result
    End Sub

    ''' <summary>
    ''' Saves settings by default, then clears the shared saved drawing files and the drawing data.
    ''' </summary>
    Private Sub ResetSession(Optional saveFirst As Boolean = True)
        If saveFirst Then SaveSettings()
        AutoCAD_Select.DrawingFile.ClearSavedDrawingFiles()
        DwgData.Clear()
    End Sub

    ''' <summary>
    ''' Each step has its own Try, so a failure does not skip the cleanup after it. The first
    ''' catches any exception; the next two catch only AutoCAD runtime exceptions. The handler
    ''' removals detach this form from shared DrawingFile and tree events.
    ''' </summary>
    Private Sub HandleFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            CaptureState(_documentContext.ActiveDocument)
        Catch ex As Exception
        End Try

        Try
            UnsubscribeDocumentEvents()
            _plotSettingUi.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        Try
            ResetSession()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

        RemoveHandler AutoCAD_Select.DrawingFile.GetCustomDrawingObjects, AddressOf CollectDrawingObjects
        RemoveHandler DwgForPageSetupComboBox.SelectedIndexChanged, AddressOf OnPageSetupIndexChanged
        RemoveHandler TreeviewAcadSelect.DragDropped, AddressOf RefreshTree
        RemoveHandler TreeviewAcadSelect.DrawingObjectAdded, AddressOf ProcessDrawingObject
        RemoveHandler AutoCAD_Select.DrawingFile.DrawingDataIsGoingToClose, AddressOf LoadDrawingFromDatabase
    End Sub

    ''' <summary>
    ''' Writes to the AutoCAD command line when an editor exists, and always appends to a log file
    ''' in the application folder. WriteLine plus an extra newline leaves a blank line after each
    ''' entry.
    ''' </summary>
    Private Sub WriteLog(message As String)
        If Commons1.ThisEditor IsNot Nothing Then
            Commons1.ThisEditor.WriteMessage(Resources.LabelStrings.LogPrefix + message + Resources.LabelStrings.NewLineText)
        End If

        Dim logPath = IO.Path.Combine(clsRun2Core.GetAppFolderPath(), Resources.LabelStrings.LogFileName)
        Dim writer As New IO.StreamWriter(logPath, True)
        writer.WriteLine(Resources.LabelStrings.LogPrefix + message + Environment.NewLine)
        writer.Close()
    End Sub

    Private Sub UpdateActivationVisibility(sender As Object, e As EventArgs) Handles ActivateButton.Click
        ' The button stays visible until the activation call returns the ActivatedResult label.
        ActivateButton.Visible = (Global.AddInBridge.LicenseStartup.License.EnterActivationKey(Resources.LabelStrings.EmptyValue, 0) <> Resources.LabelStrings.ActivatedResult)
    End Sub

    ''' <summary>
    ''' False both for no document and for a document whose name is not an existing file, such as a
    ''' drawing that was never saved.
    ''' </summary>
    Private Function DocumentFileExists(doc As Document) As Boolean
        Return doc IsNot Nothing AndAlso IO.File.Exists(doc.Name)
    End Function

    ''' <summary>
    ''' Resolves the folder like the publish path. The difference is that both per-drawing options
    ''' map to the folder of `_drawingPath`, because no drawing list is grouped here.
    ''' </summary>
    Private Sub OnOpenFolderClick(sender As Object, e As EventArgs) Handles OpenOutputButton.Click
        Dim folder = GetSelectedFolder()

        If folder = Resources.LabelStrings.EachDrawingFolderOption Or folder = Resources.LabelStrings.FirstDrawingFolderOption Then
            If _drawingPath <> Resources.LabelStrings.EmptyValue Then
                folder = IO.Path.GetDirectoryName(_drawingPath)
            Else
                AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.NoDrawingFolderMessage)
                Return
            End If
        ElseIf folder = Resources.LabelStrings.InvalidFolderOption Then
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.InvalidFolderOpenMessage)
            Return
        ElseIf folder = Resources.LabelStrings.EmptyValue AndAlso Not DocumentFileExists(Commons1.ThisDocument) Then
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.UnsavedDocumentOpenMessage)
            Return
        ElseIf folder = Resources.LabelStrings.EmptyValue Then
            folder = IO.Path.GetDirectoryName(Commons1.ThisDocument.Name)
        End If

        Try
            Process.Start(folder)
        Catch ex As Exception
            AutoCAD_Select.Commons.MessageBoxShow(Resources.LabelStrings.OpenFolderErrorMessage)
        End Try
    End Sub

    Private Sub OnPageSetupIndexChanged(sender As Object, e As EventArgs)
        ' Ignored while RestoreState or a publish sets the flag, so changes made by code do not
        ' reload the page-setup database.
        If _isPublishing Then Return

        LoadSelectedDatabase()
    End Sub

    Private Sub SetFormIcon(sender As Object, e As EventArgs) Handles Me.Shown
        Icon = Global.AddInBridge.Images.PublishFormIcon
    End Sub

    ''' <summary>
    ''' The form is never left minimized: it returns to normal at its minimum size.
    ''' </summary>
    Private Sub OnRestoreFromMinimized(sender As Object, e As EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
            Size = MinimumSize
        End If
    End Sub

    ''' <summary>
    ''' With no current drawing, the mode switch disables this button and the plot-stamp box.
    ''' </summary>
    Private Sub OnSendCommandClick(sender As Object, e As EventArgs) Handles CmdPlotStamp.Click
        Dim doc = Commons1.ThisDocument

        If doc IsNot Nothing Then
            doc.SendStringToExecute(Resources.LabelStrings.CommandString, False, False, True)
        Else
            NoAcadDocMode = True
        End If
    End Sub

    Private Sub OnDocumentCheck(sender As Object, e As EventArgs) Handles Me.Shown
        If Commons1.ThisDocument Is Nothing Then
            NoAcadDocMode = True
        End If
    End Sub

    Private Sub UpdateMergeOptions(sender As Object, e As EventArgs) Handles MergePdfCheckBox.CheckedChanged
        GrMergePDF.Enabled = MergePdfCheckBox.Checked
    End Sub

    Private Sub OnWindowDisposed(sender As Object, e As EventArgs) Handles Me.Disposed
    End Sub

    ''' <summary>
    ''' Ctrl or Shift alone toggles the check of the node under the cursor. Both held at once match
    ''' neither test.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(sender As Object, e As EventArgs) Handles DstTreeView.NodeMouseClick
        Dim node = DstTreeView.GetNodeAt(DstTreeView.PointToClient(Control.MousePosition))
        If node IsNot Nothing AndAlso (Control.ModifierKeys = Keys.Control Or Control.ModifierKeys = Keys.Shift) Then
            node.Checked = Not node.Checked
        End If
    End Sub

    Private Sub OnTreeViewSelect(sender As Object, e As TreeViewEventArgs)
    End Sub

    ''' <summary>
    ''' Toggles the setting. With no file chosen it opens a picker, and cancelling leaves none
    ''' chosen; with a file already chosen it clears it.
    ''' </summary>
    Private Sub OnBrowseLispClick(sender As Object, e As EventArgs) Handles CmdLoadLisp.Click
        If _lispFilePath = Resources.LabelStrings.EmptyValue Then
            Dim dialog As New System.Windows.Forms.OpenFileDialog
            dialog.Filter = Resources.LabelStrings.LispFileFilter
            dialog.RestoreDirectory = True
            dialog.Title = Resources.LabelStrings.LispDialogTitle
            If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                _lispFilePath = dialog.FileName
            End If
        Else
            _lispFilePath = Resources.LabelStrings.EmptyValue
        End If

        UpdateLispLabel()
    End Sub

    ''' <summary>
    ''' Shows the chosen file's name and a matching image, or the NoneName label when no file is
    ''' set.
    ''' </summary>
    Private Sub UpdateLispLabel()
        Dim lispName = Resources.LabelStrings.NoneName

        If _lispFilePath <> Resources.LabelStrings.EmptyValue Then
            lispName = IO.Path.GetFileName(_lispFilePath)
            CmdLoadLisp.Image = Global.AddInBridge.Images.LispChosenImage
        Else
            CmdLoadLisp.Image = Global.AddInBridge.Images.NoLispImage
        End If

        CmdLoadLisp.Text = Resources.LabelStrings.LispLabelPrefix & lispName
    End Sub

    Private Sub OnBeforePublish(sender As Object, e As EventArgs)

    End Sub

    Private Sub OnStartUpSessionChanged(sender As Object, e As EventArgs) Handles ChStartUp.CheckedChanged
        My.Settings.StartUpNewSession = ChStartUp.Checked
    End Sub

    Private Sub OnAltPlotterChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub OnOutputFolderChanged(sender As Object, e As EventArgs) Handles OutputFolderComboBox.SelectedIndexChanged
        _folderToolTip.SetToolTip(OutputFolderComboBox, OutputFolderComboBox.Text)
    End Sub

    ''' <summary>
    ''' Creates the document context only once. A new session starts when the startup setting asks
    ''' for one or there is no active project document. The current document is marked unmodified,
    ''' everything is closed, and the New button's handler runs. Otherwise settings and the active
    ''' document's state are restored.
    ''' </summary>
    Private Sub InitializeDocument()
        If _documentContext Is Nothing Then
            _documentContext = New AddInBridge.DocumentEditor(New AddInBridge.DocumentCollection, Me)
        End If

        _documentContext.PublishForm = Me

        If My.Settings.StartUpNewSession OrElse
        _documentContext.ActiveDocument Is Nothing Then
            If _documentContext.ActiveDocument IsNot Nothing Then
                _documentContext.ActiveDocument.Modified = False
            End If

            _documentContext.CloseAll()
            BtnNew.PerformClick()
        Else
            LoadSettings()
            PopulateFolderOptions()
            RestoreState(_documentContext.ActiveDocument)

            ' With title-block plotting off, a reload is marked pending and the title-block search
            ' is rerun.
            If Not ChPlotTitleBlock.Checked Then
                _reloadPending = True
                OnSearchTextChanged(TxTitleBlockName, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Settings are saved only if a document was open. After ClickNew, RestoreState receives the
    ''' new active document; a missing one makes it clear the tree and load settings itself.
    ''' Settings are then loaded again after the sheet set.
    ''' </summary>
    Private Sub OnNewClick(sender As Object, e As EventArgs) Handles BtnNew.Click

        Dim editor = _documentContext

        ResetSession(_documentContext.ActiveDocument IsNot Nothing)

        If _documentContext.ActiveDocument IsNot Nothing Then
            _documentContext.ActiveDocument.Modified = False
        End If

        editor.ClickNew()

        RestoreState(_documentContext.ActiveDocument)

        LoadSheetSetFromDatabase()
        LoadSettings()
    End Sub

    Private Sub OnOpenClick(sender As Object, e As EventArgs) Handles BtnOpen.Click
        ' Marked unmodified before opening another project.
        _documentContext.ActiveDocument.Modified = False
        _documentContext.ClickOpen()
    End Sub

    Private Sub OnSaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Marked modified so that ClickSave writes the file; the title then shows the saved path.
        _documentContext.ActiveDocument.Modified = True
        _documentContext.ClickSave()
        Text = My.Application.Info.ProductName + Resources.LabelStrings.TitleSeparator + _documentContext.ActiveDocument.FilePath
    End Sub

    Private Sub OnSaveAsClick(sender As Object, e As EventArgs) Handles BtnSaveAs.Click
        _documentContext.ClickSaveAs()
        Text = My.Application.Info.ProductName + Resources.LabelStrings.TitleSeparator + _documentContext.ActiveDocument.FilePath
    End Sub

    Private Sub OnCloseClick(sender As Object, e As EventArgs) Handles BtnCloseWithoutSave.Click
        ' Turns off autosave and clears the modified flag before closing, so nothing is written; a
        ' fresh project then starts through OnNewClick.
        _documentContext.AutoSave = False
        If _documentContext.ActiveDocument IsNot Nothing Then
            _documentContext.ActiveDocument.Modified = False
        End If
        _documentContext.CloseAll()
        OnNewClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies every publish control into the document's RunData and marks the document modified;
    ''' does nothing when no document is passed. With index 0 (current drawing) selected,
    ''' PageSetupDrawing keeps its earlier value. The tree is stored as its string form, which
    ''' RestoreState reads back.
    ''' </summary>
    Friend Sub CaptureState(Optional doc As AddInBridge.ProjectDocument = Nothing)
        If doc IsNot Nothing Then
            With doc.RunData
                .OutputFolder = GetSelectedFolder()
                If DwgForPageSetupComboBox.SelectedIndex <> 0 Then .PageSetupDrawing = DwgForPageSetupComboBox.Text
                .PageSetup = PageSetupComboBox.Text
                .AltPlotter = PlottersComboBox.Text
                .AltPlotStyle = PlotStyleComboBox.Text
                .AltPaperSize = PaperSizeComboBox.Text
                .createSubSetFolder = CreateSubsetFolderCheckBox.Checked
                .mergePDF = MergePdfCheckBox.Checked
                .op1PDF = OpAllInOne.Checked
                .op1PDFName = TxAllInOneFileName.Text
                .groupSheetUnderSubSet = OpSheetsInSubSet.Checked
                .groupLayoutUnderFolder = OpLayoutsInFolderName.Checked
                .groupSheetUnderSheetSet = OpSheetsInShSet.Checked
                .plotStamp = PlotStampCheckBox.Checked
                .PlotInBackGround = ChPublishInBackground.Checked
                .PlotTitleBlocks = ChPlotTitleBlock.Checked
                .TitleBlockName = TxTitleBlockName.Text
                .FilenameFormula = FormulaTextBox.Text
                .treeviewFileList = TreeviewAcadSelect.ToString
                .lispfilepath = _lispFilePath
                doc.Modified = True
            End With
        End If
    End Sub

    ''' <summary>
    ''' Without a document it only resets the title and tree and loads settings. With one, the flag
    ''' is set to mute page-setup and document handlers while controls change. A failure applying
    ''' the page-setup values is shown, but the remaining controls are still restored.
    ''' </summary>
    Friend Sub RestoreState(Optional doc As AddInBridge.ProjectDocument = Nothing)
        If doc Is Nothing Then
            Text = My.Application.Info.ProductName
            TreeviewAcadSelect.Clear()
            LoadSettings()
            Return
        End If

        With doc.RunData
            _isPublishing = True
            Text = My.Application.Info.ProductName + Resources.LabelStrings.TitleSeparator + _documentContext.ActiveDocument.FilePath
            Try
                ApplyDrawingPath(.PageSetupDrawing)
                PageSetupComboBox.Text = .PageSetup
                PlottersComboBox.Text = .AltPlotter
                PlotStyleComboBox.Text = .AltPlotStyle
                PaperSizeComboBox.Text = .AltPaperSize
            Catch ex As Exception
                MessageBoxX.Show(Resources.LabelStrings.RestoreErrorMessage + ex.Message, False, False, False)
            End Try
            SetFolderPath(.OutputFolder)
            CreateSubsetFolderCheckBox.Checked = .createSubSetFolder
            MergePdfCheckBox.Checked = .mergePDF
            OpAllInOne.Checked = .op1PDF
            TxAllInOneFileName.Text = .op1PDFName
            OpCustom.Checked = Not OpAllInOne.Checked
            OpSheetsInShSet.Checked = .groupSheetUnderSheetSet
            OpSheetsInSubSet.Checked = .groupSheetUnderSubSet
            OpSheetsInShSet.Checked = .groupSheetUnderSheetSet
            ' The drawing-name option is checked only when neither sub-set nor sheet-set grouping
            ' is stored.
            OpSheetsInDwgName.Checked = Not (OpSheetsInSubSet.Checked Or .groupSheetUnderSheetSet)
            OpLayoutsInFolderName.Checked = .groupLayoutUnderFolder
            OpLayoutsInDwgName.Checked = Not OpLayoutsInFolderName.Checked
            PlotStampCheckBox.Checked = .plotStamp
            ChPublishInBackground.Checked = .PlotInBackGround
            ChPlotTitleBlock.Checked = .PlotTitleBlocks
            TxTitleBlockName.Text = .TitleBlockName
            FormulaTextBox.Text = .FilenameFormula
            _lispFilePath = .lispfilepath
            UpdateLispLabel()
            _isPublishing = True
            TreeviewAcadSelect.Clear()
            ' The tree is rebuilt from the string stored by CaptureState.
            TreeviewAcadSelect.FromString(.treeviewFileList, Resources.LabelStrings.EmptyValue)
            ' The publish button counts the restored checks (no check events come from an empty list).
            UpdateSelectionSummary()
            OnDrawingsLoaded()
            _isPublishing = False
        End With
    End Sub

    ''' <summary>
    ''' Must be paired with UnsubscribeDocumentEvents, which the closing handler calls, so that
    ''' AutoCAD stops calling into a closed form.
    ''' </summary>
    Private Sub SubscribeDocumentEvents()
        AddHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
        AddHandler Application.DocumentManager.DocumentDestroyed, AddressOf OnDocumentDestroyed
    End Sub

    Private Sub UnsubscribeDocumentEvents()
        RemoveHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf OnDocumentBecameCurrent
        RemoveHandler Application.DocumentManager.DocumentDestroyed, AddressOf OnDocumentDestroyed
    End Sub

    Private Sub OnDocumentDestroyed(sender As Object, e As DocumentDestroyedEventArgs)
        ' After a drawing closes, the mode depends on whether any current drawing remains. The
        ' page-setup list is reloaded only when its source is the current drawing and none is
        ' left.
        NoAcadDocMode = Commons1.ThisDocument Is Nothing
        If Not _isPublishing AndAlso DwgForPageSetupComboBox.SelectedIndex = 0 AndAlso NoAcadDocMode Then LoadSelectedDatabase()
    End Sub

    Private Sub OnDocumentBecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        ' Switching drawings reloads the page-setup list only when its source is the current
        ' drawing (index 0) and no publish or restore is running.
        NoAcadDocMode = e.Document Is Nothing
        If Not _isPublishing AndAlso DwgForPageSetupComboBox.SelectedIndex = 0 Then LoadSelectedDatabase()
    End Sub

    Private Sub OnDocumentActivated(sender As Object, e As DocumentCollectionEventArgs)

    End Sub

    Private Sub OnDocumentClosing(sender As Object, e As DocumentDestroyedEventArgs)

    End Sub

    Private Sub OnDocumentActivationChanged(sender As Object, e As DocumentActivationChangedEventArgs)

    End Sub

    Private Sub OnWindowClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing

    End Sub

    Private Sub OnWindowClosed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub
    ''' <summary>
    ''' The setter changes controls only when the value actually changes. Without a document, the
    ''' plot-stamp box and its command button are disabled, and the button copies the box's
    ''' explanatory tooltip. The backing field starts as False, so setting False first does nothing.
    ''' </summary>
    Public Property NoAcadDocMode As Boolean
        Get
            Return _isNoAcadDocMode
        End Get

        Set(value As Boolean)
            If _isNoAcadDocMode <> value Then
                PlotStampCheckBox.Enabled = Not value

                If PlotStampCheckBox.Enabled Then
                    ToolTip.SetToolTip(PlotStampCheckBox, Resources.LabelStrings.EmptyValue)
                Else
                    ToolTip.SetToolTip(PlotStampCheckBox, Resources.LabelStrings.NoDocumentToolTip)
                End If

                CmdPlotStamp.Enabled = PlotStampCheckBox.Enabled
                ToolTip.SetToolTip(CmdPlotStamp, ToolTip.GetToolTip(PlotStampCheckBox))
            End If

            _isNoAcadDocMode = value
        End Set
    End Property
End Class
End Namespace
