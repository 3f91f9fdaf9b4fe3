Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Labels = Resources.LabelStrings

' The tests share the host's static state, the open forms and standard output: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in of part 005 as the host runs it, with the stand-in drawing tests/data/drawings/B.dwg
''' (no sheet set entry) open: load, JTBBATCHPUBLISH, the dialog watcher lisp, and the publish window
''' that opens behind the licence check. Editor messages are captured from standard output.
''' </summary>
Public Class AddInTests
    Implements IDisposable

    Private ReadOnly stdout As TextWriter = Console.Out
    Private ReadOnly out As New StringWriter

    Public Sub New()
        ' The command and the window read the licence that the start class makes; no drawing is open
        ' yet, so this writes nothing.
        AddInBridge.LicenseStartup.Initialize()
        Console.SetOut(out)
        AcApp.DocumentManager.Open(DataPath("drawings/B.dwg"), False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(stdout)
        AcApp.DocumentManager.CloseAll()
    End Sub

    <Fact>
    Public Sub HostLoadCallsTheStartClassWhichWritesTheLoadedLine()
        ' As the host's NETLOAD does: the class named by the assembly attribute, then Initialize.
        Dim asm As Reflection.Assembly = GetType(BrimeBex.md_Commands).Assembly
        Dim start As ExtensionApplicationAttribute = asm.GetCustomAttributes(GetType(ExtensionApplicationAttribute), False).Cast(Of ExtensionApplicationAttribute)().Single()
        CType(Activator.CreateInstance(start.Type), IExtensionApplication).Initialize()

        Assert.Equal(vbLf & "Batch Publish version " & asm.GetName().Version.ToString() & " by BrimeBex loaded. Type JTBBATCHPUBLISH to open the publish window." & vbLf, out.ToString())
    End Sub

    <Fact>
    Public Sub PublishDstIsRefusedByTheLicenceAndShowsTheVersionMessageOutOfRange()
        BrimeBex.md_Commands.PublishDST()
        Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of BrimeBex.frmDSTPublish)())
        Assert.Equal("", out.ToString())

        Dim caption As String = Nothing, text As String = Nothing
        Dim timer As New Timer With {.Interval = 200}
        ' The message box is modal, so it is read and closed from a timer ticking in its message loop.
        AddHandler timer.Tick,
            Sub()
                Dim box As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                If box Is Nothing Then Exit Sub
                caption = box.Text
                text = CStr(Member(box, "msgbox_text"))
                box.Close()
            End Sub
        Dim saved As Object = AcApp.GetSystemVariable(Labels.VersionVariable)
        AcApp.SetSystemVariable(Labels.VersionVariable, "26.0s (stand-in)")
        Try
            timer.Start()
            BrimeBex.md_Commands.PublishDST()
        Finally
            timer.Stop()
            AcApp.SetSystemVariable(Labels.VersionVariable, saved)
        End Try

        Assert.Equal("Batch Publish", caption)
        Assert.Equal("This version of the CAD program is not supported.", text)

        ' The version (24.1) is read the same where the decimal separator is a comma.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(BrimeBex.md_Commands.ValidCadVersion(25))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub DialogShooterTogglesAndPrintsTheState()
        BrimeBex.AutoCAD_API.ToggleDialogShooter()
        BrimeBex.AutoCAD_API.ToggleDialogShooter()

        Assert.Equal(vbLf & "Show dialogs while drawings open: True" & vbLf & "Show dialogs while drawings open: False", out.ToString())
    End Sub

    <Fact>
    Public Sub PublishWindowLoadsWithItsTextsActivationButtonAndFilledCombos()
        Dim failure As System.Exception = Nothing
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) failure = e.Exception
        AddHandler System.Windows.Forms.Application.ThreadException, onError
        Dim frm As New BrimeBex.frmDSTPublish
        Try
            ' As JTBBATCHPUBLISH shows it once the licence check passes.
            AcApp.ShowModelessDialog(frm)
            System.Windows.Forms.Application.DoEvents()
            Assert.True(frm.Visible)

            Dim blank As String() = AllControls(frm).Where(Function(c) c.Visible AndAlso c.Text = "" AndAlso
                (TypeOf c Is Label OrElse TypeOf c Is ButtonBase OrElse TypeOf c Is GroupBox)).Select(Function(c) c.Name).OrderBy(Function(n) n).ToArray()
            ' Meant: the designer gives New and Open images only and the merge group no caption (its
            ' check box stands above it); Load empties the page setup description, and the plotter
            ' description stays empty while no page setup is chosen.
            Assert.Equal({"BtnNew", "BtnOpen", "GrMergePDF", "LbDescPageSetups", "PlotterDescLabel"}, blank)
            Assert.True(frm.ActivateButton.Visible)
            Assert.Equal({Labels.CboSelectDwgSheetset, Labels.CboSelectDWGPL, Labels.CboInputOutputSheetset}, frm.OutputFolderComboBox.Items.Cast(Of String)().Take(3))
            For Each combo As ComboBox In {frm.PageSetupComboBox, frm.PlottersComboBox, frm.PaperSizeComboBox, frm.PlotStyleComboBox}
                Assert.NotEmpty(combo.Items)
            Next
            Assert.Null(failure)
        Finally
            frm.Close()
            frm.Dispose()
            RemoveHandler System.Windows.Forms.Application.ThreadException, onError
        End Try
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function
End Class
