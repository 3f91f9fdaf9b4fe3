Imports System.IO
Imports System.Windows.Forms
Imports BrimeBex
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The publish window's options (page setup, output folder, merge
''' options, project files, previous log, settings, activation, plot stamp), driven through the window
''' as the command shows it, once the licence check has passed. The drawings of tests/data/drawings
''' are copied to a temp folder (A.dwg: named page setups and a sheet set entry whose file is missing;
''' B.dwg: named plot styles, no sheet set). The user settings the tests touch are put back.
''' </summary>
Public Class PublishWindowOptionsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the system temp path, named with a dash-free
    ''' GUID so separate runs do not share files; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "PublishWindowOptionsTests-" & Guid.NewGuid().ToString("N"))
    Private frm As frmDSTPublish
    Private failure As System.Exception
    ''' <summary>
    ''' Exceptions thrown inside window event handlers go to Application.ThreadException instead of
    ''' failing the test. This handler keeps the latest one in failure, and Dispose rethrows it
    ''' wrapped, so a handler that failed still fails the test.
    ''' </summary>
    Private ReadOnly onError As Threading.ThreadExceptionEventHandler = Sub(s, e) failure = e.Exception
    ''' <summary>
    ''' Holds every settings property value as it was before the test, keyed by property name.
    ''' Dispose writes these back and saves them, so values a test or a closing window wrote do not
    ''' reach the user's settings or the next test.
    ''' </summary>
    Private ReadOnly savedSettings As New Dictionary(Of String, Object)

    Public Sub New()
        AddInBridge.LicenseStartup.Initialize()
        ' gate is set through SetValue with no target, as a static field or property is, to True
        ' for the test's lifetime; Dispose sets it back to False.
        gate.SetValue(Nothing, True)
        ' The drawings are copied so that tests may open and change them without touching
        ' tests/data.
        CopyFolder(DataPath("drawings"), temp)
        ' The snapshot is taken before any setting below is changed, so Dispose restores the
        ' user's own values rather than the ones the test put in place.
        For Each p As System.Configuration.SettingsProperty In Settings.Properties
            savedSettings(p.Name) = Settings.Item(p.Name)
        Next
        ' The window's ChStartUp check box follows this setting, as
        ' SettingsSurviveClosingAndReopeningTheWindow shows, so each test starts with it checked
        ' even if an earlier run left it off.
        Settings.StartUpNewSession = True
        ' The window opens at its designed size with empty recent lists, whatever an earlier run left.
        Settings.MainForm2Text = "" : Settings.OutputFolders = "" : Settings.DrawingPathForPageSetup = ""
        ' Registered only after the setup above, and removed in Dispose; it catches handler
        ' failures raised while DoEvents or PerformClick pump window messages.
        AddHandler System.Windows.Forms.Application.ThreadException, onError
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test may already have disposed the form, for example through AbortButton, so it is
        ' only closed when it is still alive.
        If frm IsNot Nothing AndAlso Not frm.IsDisposed Then
            frm.Close()
            frm.Dispose()
        End If
        ' ToArray takes a copy first, because closing a form removes it from OpenForms while the
        ' loop runs. This also closes extra windows a test opened, such as the previous-log
        ' viewer.
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
        ' _logTexts is shared by every window, so a log left by one test would otherwise be shown
        ' as the previous run in the next test's window.
        frmDSTPublish._logTexts = Nothing
        gate.SetValue(Nothing, False)
        ' The saved values are restored before Settings.Save, so the file on disk ends up holding
        ' the user's values again and not what the window wrote while closing.
        For Each pair As KeyValuePair(Of String, Object) In savedSettings
            Settings.Item(pair.Key) = pair.Value
        Next
        Settings.Save()
        RemoveHandler System.Windows.Forms.Application.ThreadException, onError
        ' Drawings are closed before their temp folder is deleted. The command queue and the saved
        ' drawing file list are emptied so the next test starts from nothing.
        AcApp.DocumentManager.CloseAll()
        Autodesk.AutoCAD.Internal.CommandQueue.Clear()
        AutoCAD_Select.DrawingFile.ClearSavedDrawingFiles()
        Directory.Delete(temp, True)
        ' Thrown last, so that a failed event still lets every cleanup step above run first.
        If failure IsNot Nothing Then Throw New System.Exception("A window event failed", failure)
    End Sub

    ''' <summary>
    ''' Shortcut to the shared default settings instance, which the tests both set up and inspect.
    ''' </summary>
    Private Shared ReadOnly Property Settings As BrimeBex.My.MySettings
        Get
            Return BrimeBex.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Full path of a copied drawing inside this test's temp folder.
    ''' </summary>
    Private Function Dwg(ByVal name As String) As String
        Return Path.Combine(temp, name)
    End Function

    ' Opens the drawings (the last one is current) and shows the window as JTBBATCHPUBLISH does,
    ' answering the messages of its start.
    Private Sub OpenWindow(ByVal messages As List(Of String), ParamArray drawings As String())
        For Each d As String In drawings
            ' The False argument is the read-only flag, so each drawing opens for writing.
            AcApp.DocumentManager.Open(Dwg(d), False)
        Next
        ' Answering is given the replies for dialogs (none here) and collects into messages the
        ' messages shown while its action runs. Building and showing the form inside it means any
        ' message raised during the window's start is captured as well.
        Answering({}, messages, Sub()
                                   frm = New frmDSTPublish
                                   AcApp.ShowModelessDialog(frm)
                               End Sub)
        ' Lets queued window messages run before the test reads controls.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns the combo box items into strings so that Assert.Contains and array equality can
    ''' compare them.
    ''' </summary>
    Private Shared Function Items(ByVal combo As ComboBox) As String()
        Return combo.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub PageSetupsComeFromTheCurrentOrABrowsedDrawingAndAPlotterRefillsThePapers()
        Dim messages As New List(Of String)
        ' B is opened first and A last, so A is the current drawing and its named page setups,
        ' such as "PDF A3", fill the list.
        OpenWindow(messages, "B.dwg", "A.dwg")
        Assert.Contains("PDF A3", Items(frm.PageSetupComboBox))

        ' Browsing to B replaces A's page setups with B's "(L3)" and loads B's plot styles. The
        ' browsed path is stored in settings with a trailing "|".
        Answering({Dwg("B.dwg")}, messages, Sub() frm.BrowsePageSetupsButton.PerformClick())

        Assert.Equal(Dwg("B.dwg"), frm.DwgForPageSetupComboBox.Text)
        Assert.Contains("(L3)", Items(frm.PageSetupComboBox))
        Assert.DoesNotContain("PDF A3", Items(frm.PageSetupComboBox))
        Assert.Contains("monochrome.stb", Items(frm.PlotStyleComboBox))
        Assert.Equal(Dwg("B.dwg") & "|", Settings.DrawingPathForPageSetup)
        ' Choosing a plotter refills the paper sizes: the PDF plotter's list has no Letter size,
        ' but Office Printer's has one.
        frm.PlottersComboBox.SelectedItem = "DWG To PDF.pc3"
        Assert.DoesNotContain("Letter (8.5 x 11 in)", Items(frm.PaperSizeComboBox))
        frm.PlottersComboBox.SelectedItem = "Office Printer"
        Assert.Contains("Letter (8.5 x 11 in)", Items(frm.PaperSizeComboBox))
    End Sub

    ' Each browsed folder goes on top of the recent list, which keeps nine in the settings.
    <Fact>
    Public Sub BrowsedOutputFoldersLeadTheRecentListOfWhichNineAreKept()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' Creates ten folders, out0 to out9, which is one more than the nine the settings keep.
        Dim folders As String() = Enumerable.Range(0, 10).Select(Function(i) Directory.CreateDirectory(Path.Combine(temp, "out" & i)).FullName).ToArray()

        ' Each click takes the next folder from the answers in order, so out9 is browsed last and
        ' is the one left selected.
        Answering(folders, messages, Sub()
                                         For i As Integer = 1 To folders.Length
                                             frm.BrowseOutFolderButton.PerformClick()
                                         Next
                                     End Sub)

        Assert.Equal(folders(9), frm.OutputFolderComboBox.Text)
        ' The three fixed choices stay at the top. After them come all ten browsed folders, newest
        ' first, for the current session.
        Assert.Equal({"Current Drawing Folder", "Same As Drawing", "First Drawing Folder"}, Items(frm.OutputFolderComboBox).Take(3).ToArray())
        Assert.Equal(folders.Reverse().ToArray(), Items(frm.OutputFolderComboBox).Skip(3).ToArray())
        ' The settings string joins only the nine newest folders with "|" and ends with "|",
        ' giving "out9|out8|…|out1|". The oldest folder, out0, is dropped.
        Assert.Equal(String.Join("|", folders.Reverse().Take(9)) & "|", Settings.OutputFolders)
    End Sub

    ' The mistake the code checks: the current drawing's folder without a drawing open.
    <Fact>
    Public Sub OpenFolderOfTheCurrentDrawingWithoutOneOpenShowsTheCodesMessage()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' Closes the only drawing, so there is no current document while the window stays open.
        AcApp.DocumentManager.MdiActiveDocument.CloseAndDiscard()

        Answering({}, messages, Sub() frm.OpenOutputButton.PerformClick())

        ' Exactly one message is shown, the resource text, which means the code refuses the action
        ' instead of throwing.
        Assert.Equal({Resources.LabelStrings.InvalidFolderOpenMessage}, messages.ToArray())
    End Sub

    <Fact>
    Public Sub MergeEnablesItsGroupAndTheNameBoxOnlyWithAllInOne()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' The merge group starts disabled because merging is off.
        Assert.False(frm.GrMergePDF.Enabled)

        frm.MergePdfCheckBox.Checked = True
        ' With merge on and All-in-one chosen, the file name box can be used and the sheet set
        ' options cannot. Choosing Custom reverses both.
        frm.OpAllInOne.PerformClick()
        Assert.True(frm.GrMergePDF.Enabled)
        Assert.True(frm.TxAllInOneFileName.Enabled)
        Assert.False(frm.GrSheetSetOptions.Enabled)

        frm.OpCustom.PerformClick()
        Assert.False(frm.TxAllInOneFileName.Enabled)
        Assert.True(frm.GrSheetSetOptions.Enabled)
        Assert.True(frm.GrDrawingsOptions.Enabled)
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheProjectNewClearsOpenRestoresTreeAndChecksCloseStartsANewOne()
        Dim messages As New List(Of String)
        Dim project As String = Path.Combine(temp, "p1.bpp")
        OpenWindow(messages, "B.dwg")
        ' Adds the current drawing B to the tree; its layout node is L3.
        frm.AddCurrentMenuItem.PerformClick()
        FindNode(frm.DstTreeView.Nodes, "L3").Checked = True
        frm.MergePdfCheckBox.Checked = True

        ' The project is read back with the application's JSON serializer, so the test checks what
        ' the file holds and not only what the window shows.
        Answering({project}, messages, Sub() frm.BtnSaveAs.PerformClick())
        Dim saved As clsRunData = CType(_7cadAppForm.Json.JsonSerialize_New(GetType(clsRunData), project), clsRunData)
        Assert.True(saved.mergePDF)
        ' Each tree entry is stored as fields joined by "|". For the checked layout the entry
        ' contains 5, B's path and L3.
        Assert.Contains("5|" & Dwg("B.dwg") & "|L3", saved.treeviewFileList)

        ' New empties the tree and clears merge. Publish becomes disabled because nothing is
        ' checked.
        frm.BtnNew.PerformClick()
        Assert.Equal(0, frm.DstTreeView.Nodes.Count)
        Assert.False(frm.MergePdfCheckBox.Checked)
        Assert.False(frm.PublishButton.Enabled)

        ' Opening restores the tree with its check marks, the Publish caption counting one sheet
        ' in one drawing, merge, and the project path in the title.
        Answering({project}, messages, Sub() frm.BtnOpen.PerformClick())
        Assert.True(FindNode(frm.DstTreeView.Nodes, "L3").Checked)
        Assert.Equal("Publish 1 sheet(s) in 1 drawing(s)", frm.PublishButton.Text)
        Assert.True(frm.MergePdfCheckBox.Checked)
        Assert.EndsWith(project, frm.Text)

        ' The close button is hidden in the window's layout; its click is raised as a click would.
        CallPrivate(frm.BtnCloseWithoutSave, "OnClick", EventArgs.Empty)
        ' Closing without saving starts a new project: the tree is emptied and the path leaves the
        ' title. The empty messages list shows that nothing was asked.
        Assert.Equal(0, frm.DstTreeView.Nodes.Count)
        Assert.DoesNotContain(project, frm.Text)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub PreviousLogShowsTheLastLogOrTheCodesMessageWhenThereIsNone()
        Dim messages As New List(Of String)
        ' The shared log is filled before the window opens, so the window finds a previous run to
        ' show.
        frmDSTPublish._logTexts = New Toolbox.LogTexts("Last run")
        frmDSTPublish._logTexts.Add("B.dwg", "Done")
        OpenWindow(messages, "B.dwg")

        frm.PreLogButton.PerformClick()
        ' Clicking the button opened some other visible form next to the window; this is the log
        ' viewer.
        Assert.Contains(System.Windows.Forms.Application.OpenForms.Cast(Of Form)(), Function(f) f.Visible AndAlso f IsNot frm)

        frmDSTPublish._logTexts = Nothing
        ' Once the log is gone, the same button shows NoLogMessage and disables itself.
        Answering({}, messages, Sub() frm.PreLogButton.PerformClick())
        Assert.Equal({Resources.LabelStrings.NoLogMessage}, messages.ToArray())
        Assert.False(frm.PreLogButton.Enabled)
    End Sub

    ' Closing saves to the user settings file (read back as a restarted host would) and the
    ' reopened window shows them again.
    <Fact>
    Public Sub SettingsSurviveClosingAndReopeningTheWindow()
        Dim messages As New List(Of String)
        Dim folder As String = Directory.CreateDirectory(Path.Combine(temp, "out")).FullName
        ' These settings are set before the window opens so that it loads them. The formulas are
        ' two entries separated by a line feed.
        Settings.SavedFormulas = "{A}" & vbLf & "{B}" : Settings.OutputFolders = folder & "|"
        OpenWindow(messages, "B.dwg")
        Assert.Contains(folder, Items(frm.OutputFolderComboBox))
        frm.AddCurrentMenuItem.PerformClick()
        Answering({Dwg("A.dwg")}, messages, Sub() frm.BrowsePageSetupsButton.PerformClick())
        frm.PlottersComboBox.SelectedItem = "DWG To PDF.pc3"
        frm.ChStartUp.Checked = False
        ' The size is recorded so it can be compared after the window is reopened.
        Dim size As Drawing.Size = frm.Size
        ' Cleared here, so only the close can write them back.
        Settings.SavedFormulas = "" : Settings.OutputFolders = "" : Settings.DrawingPathForPageSetup = ""

        ' Abort closes and disposes the window, and closing writes the settings.
        frm.AbortButton.PerformClick()
        ' A new MySettings that calls Reload reads the stored file, not the in-memory default
        ' instance the test has just cleared.
        Dim stored As New BrimeBex.My.MySettings()
        stored.Reload()

        Assert.True(frm.IsDisposed)
        Assert.Equal("{A}" & vbLf & "{B}", stored.SavedFormulas)
        Assert.Equal(folder & "|", stored.OutputFolders)
        Assert.Equal(Dwg("A.dwg") & "|", stored.DrawingPathForPageSetup)
        Assert.False(stored.StartUpNewSession)
        ' MainForm2Text stores control values as control name, tab, value. The plotter chosen
        ' above is among them.
        Assert.Contains("PlottersComboBox" & vbTab & "DWG To PDF.pc3", stored.MainForm2Text)

        ' The window is reopened with no drawing, so every value checked below can only come from
        ' the stored settings.
        OpenWindow(messages)
        Assert.False(frm.ChStartUp.Checked)
        Assert.Equal("DWG To PDF.pc3", frm.PlottersComboBox.Text)
        Assert.Contains(folder, Items(frm.OutputFolderComboBox))
        Assert.Contains(Dwg("A.dwg"), Items(frm.DwgForPageSetupComboBox))
        ' Member reads the window's private _fieldTextBox, whose saved texts hold the two formulas
        ' again.
        Assert.Equal({"{A}", "{B}"}, CType(Member(frm, "_fieldTextBox"), FieldTextBox).mSavedTexts.ToArray())
        Assert.Equal(size, frm.Size)
        Assert.Empty(messages)
    End Sub

    ' The new project that each opening of the window starts keeps the browsed list.
    <Fact>
    Public Sub ADrawingBrowsedForPageSetupsIsListedInTheNextWindow()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        Answering({Dwg("A.dwg")}, messages, Sub() frm.BrowsePageSetupsButton.PerformClick())
        frm.AbortButton.PerformClick()

        ' Reopened with no drawing, so A can only be in the list because the first window saved
        ' it.
        OpenWindow(messages)

        Assert.Contains(Dwg("A.dwg"), Items(frm.DwgForPageSetupComboBox))
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub ActivateButtonStaysVisibleWhenTheLicenceRefuses()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' The button is visible at start even though the licence check passed.
        Assert.True(frm.ActivateButton.Visible)

        ' Activation is refused here: exactly one message is shown, it starts with "NOT
        ' ACTIVATED", and the button stays visible.
        Answering({}, messages, Sub() frm.ActivateButton.PerformClick())

        Assert.True(frm.ActivateButton.Visible)
        Assert.Single(messages)
        Assert.StartsWith("NOT ACTIVATED", messages(0))
    End Sub

    <Fact>
    Public Sub PlotStampSendsItsCommandAndIsDisabledWithTheTooltipOnceNoDrawingIsOpen()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' The queue is emptied after opening, so the only queued command is the one the click
        ' sends.
        Autodesk.AutoCAD.Internal.CommandQueue.Clear()

        frm.CmdPlotStamp.PerformClick()
        Assert.Equal("_PLOTSTAMP", Autodesk.AutoCAD.Internal.CommandQueue.Dequeue())

        ' Closing the last drawing disables both plot stamp controls and gives them the NoDocument
        ' tooltip while the window stays open.
        AcApp.DocumentManager.MdiActiveDocument.CloseAndDiscard()
        Assert.False(frm.CmdPlotStamp.Enabled)
        Assert.False(frm.PlotStampCheckBox.Enabled)
        Assert.Equal(Resources.LabelStrings.NoDocumentToolTip, frm.ToolTip.GetToolTip(frm.CmdPlotStamp))
        Assert.Equal(Resources.LabelStrings.NoDocumentToolTip, frm.ToolTip.GetToolTip(frm.PlotStampCheckBox))
    End Sub

    ' With no drawing open the window opens fully set up, its plot stamp disabled.
    <Fact>
    Public Sub WindowOpensWithNoDrawingOpenItsListsFilledAndThePlotStampDisabled()
        Dim messages As New List(Of String)
        OpenWindow(messages)

        ' The plotter, paper and style lists are filled even without a drawing to read them from.
        For Each combo As ComboBox In {frm.PlottersComboBox, frm.PaperSizeComboBox, frm.PlotStyleComboBox}
            Assert.NotEmpty(combo.Items)
        Next
        Assert.False(frm.CmdPlotStamp.Enabled)
        Assert.Empty(messages)
    End Sub

    ' The output folder choices agree between SetFolderPath and GetSelectedFolder.
    <Fact>
    Public Sub SetFolderPathAndGetSelectedFolderRoundTrip()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")

        ' Both named choices and a real folder path read back unchanged.
        For Each folder As String In {Resources.LabelStrings.EachDrawingFolderOption, Resources.LabelStrings.FirstDrawingFolderOption, temp}
            CallPrivate(frm, "SetFolderPath", folder)
            Assert.Equal(folder, CallPrivate(frm, "GetSelectedFolder"))
        Next
        ' The current-drawing choice resolves to the folder of the current drawing, which is temp
        ' because B.dwg lives there. It becomes InvalidFolderOption once no drawing is open.
        CallPrivate(frm, "SetFolderPath", Resources.LabelStrings.TextCurrentDrawingFolder)
        Assert.Equal(temp, CallPrivate(frm, "GetSelectedFolder"))
        AcApp.DocumentManager.MdiActiveDocument.CloseAndDiscard()
        Assert.Equal(Resources.LabelStrings.InvalidFolderOption, CallPrivate(frm, "GetSelectedFolder"))
    End Sub

    ' Every option captured into a project, changed in the window and restored gives the same project.
    <Fact>
    Public Sub CaptureStateAndRestoreStateRoundTrip()
        Dim messages As New List(Of String)
        OpenWindow(messages, "B.dwg")
        ' Every option is moved away from its default before the capture.
        frm.PageSetupComboBox.SelectedItem = "(L3)"
        frm.PlottersComboBox.SelectedItem = "Office Printer"
        frm.PaperSizeComboBox.SelectedItem = "Letter (8.5 x 11 in)"
        frm.PlotStyleComboBox.SelectedItem = "monochrome.stb"
        CallPrivate(frm, "SetFolderPath", temp)
        frm.CreateSubsetFolderCheckBox.Checked = True
        frm.MergePdfCheckBox.Checked = True
        frm.OpCustom.Checked = True
        frm.OpSheetsInSubSet.Checked = True
        frm.OpLayoutsInFolderName.Checked = True
        frm.TxAllInOneFileName.Text = "All"
        frm.TxTitleBlockName.Text = "TB-A3"
        frm.FormulaTextBox.Text = "{LAYOUT}"
        ' A project document with an empty path. CaptureState fills its RunData from the window.
        Dim doc As New AddInBridge.ProjectDocument("", Nothing)
        frm.CaptureState(doc)
        ' Serializing RunData to JSON turns the whole captured state into one string that a single
        ' assertion can compare.
        Dim first As String = Newtonsoft.Json.JsonConvert.SerializeObject(doc.RunData)

        ' Options are changed, then restored from doc, then captured again. Both captures must
        ' match.
        frm.PlottersComboBox.SelectedIndex = 0
        CallPrivate(frm, "SetFolderPath", Resources.LabelStrings.EachDrawingFolderOption)
        frm.MergePdfCheckBox.Checked = False
        frm.OpAllInOne.Checked = True
        frm.OpSheetsInShSet.Checked = True
        frm.TxTitleBlockName.Text = ""
        frm.RestoreState(doc)
        frm.CaptureState(doc)

        Assert.Equal(first, Newtonsoft.Json.JsonConvert.SerializeObject(doc.RunData))
        ' The paper size survives even though restoring the plotter refills the paper list.
        Assert.Equal("Letter (8.5 x 11 in)", frm.PaperSizeComboBox.Text)
        Assert.Equal(temp, frm.OutputFolderComboBox.Text)
        Assert.True(frm.OpSheetsInSubSet.Checked)
        Assert.Empty(messages)
    End Sub

End Class
