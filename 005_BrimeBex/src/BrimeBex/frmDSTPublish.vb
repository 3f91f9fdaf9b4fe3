' Holds the state and child controls of a Windows Forms dialog that works with AutoCAD plot
' settings, a tree view of AutoCAD selections, drawing paths and an output folder. The constructor
' builds the controls through InitializeComponent, and Dispose releases the component container
' before handing over to the base form. Instance fields are shared by every part of this partial
' class, while the two Shared fields hold one value for all instances of the form.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports BrimeBex.Toolbox
Imports System.Drawing.Printing
Imports BrimeBex.SheetSet
Imports BrimeBex.Autodesk
Imports BrimeBex.AutoCAD_Select

Namespace BrimeBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmDSTPublish
    Inherits System.Windows.Forms.Form

#Region "Local menu Declarations"
    Private _plotSettingsList As List(Of PlotSettings)
    Private _plotSettingUi As PlotSettingUI
    ''' <summary>
    ''' WithEvents lets Handles clauses in the class attach to this tree view's events, and
    ''' assigning a new instance moves those handlers to it automatically.
    ''' </summary>
    Private WithEvents AcadSelectTreeView As AutoCADSelectTreeView 'Treeview
    Private _isPublishing As Boolean
    Private _folderToolTip As New System.Windows.Forms.ToolTip

#Region "Printing variables"

    ''' <summary>
    ''' Being Shared, this flag keeps its value across every instance of the form, so it survives
    ''' closing and reopening the dialog in the same process.
    ''' </summary>
    Private Shared _isInitialized As Boolean
    Private _expandingNodes As Boolean

#End Region ' Printing variables

    Private _previewedFormula As String
    Private _handlingTreeSelect As Boolean
    ''' <summary>
    ''' Friend Shared makes the log texts reachable from other code in the assembly without needing
    ''' an instance of the form.
    ''' </summary>
    Friend Shared _logTexts As Toolbox.LogTexts
    Private _outputFolder As String
    Private _drawingPath As String

    Private _selectedPlotSettings As PlotSettings
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless SynchronizingObject is
    ''' set, so handlers that touch controls must marshal back to the UI thread.
    ''' </summary>
    Private _previewTimer As Timers.Timer
    Private _lastChangeTime As Date
    Private _lispFilePath As String
#End Region


#Region "File Menu functions"

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region


#Region "dwg drawing and Batch Publish Operations"
    ''' <summary>
    ''' Shared, so one document context serves every open instance of the form.
    ''' </summary>
    Private Shared _documentContext As AddInBridge.DocumentEditor
    Private _isNoAcadDocMode As Boolean
    Private _fieldTextBox As FieldTextBox
    ''' <summary>
    ''' Filled when the form is constructed, before the constructor body runs, with ten entries in
    ''' order DateFormat1 to DateFormat10 at indexes 0 to 9.
    ''' </summary>
    Private _dateFormats() As String = {Global.Resources.LabelStrings.DateFormat1(), Global.Resources.LabelStrings.DateFormat2(), Global.Resources.LabelStrings.DateFormat3(), Global.Resources.LabelStrings.DateFormat4(), Global.Resources.LabelStrings.DateFormat5(), Global.Resources.LabelStrings.DateFormat6(), Global.Resources.LabelStrings.DateFormat7(), Global.Resources.LabelStrings.DateFormat8(), Global.Resources.LabelStrings.DateFormat9(), Global.Resources.LabelStrings.DateFormat10()}
    Private _reloadPending As Boolean
    Private _drawingObjectCount As Integer

    ''' <summary>
    ''' Read from resources once at construction, so it keeps the text of the culture in effect at
    ''' that moment.
    ''' </summary>
    Private _loadingTitle As String = Global.Resources.LabelStrings.LoadingDrawingsTitle()

#End Region

#Region "Controls"
    ''' <summary>
    ''' Dispose releases this container only when it is not Nothing.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents CtbComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FourthLabel As System.Windows.Forms.Label
    Friend WithEvents FifthLabel As System.Windows.Forms.Label
    Friend WithEvents EighthLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllInOneFileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DrawingsOptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutsInFolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LayoutsInDwgRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CustomRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AllInOneRadio As System.Windows.Forms.RadioButton
    Friend WithEvents EleventhLabel As System.Windows.Forms.Label
    Friend WithEvents TitleBlockNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescLabel As System.Windows.Forms.Label
    Friend WithEvents DescPageSetupsLabel As System.Windows.Forms.Label
    Friend WithEvents PropertiesListView As System.Windows.Forms.ListView
    Friend WithEvents MenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChStartUp As System.Windows.Forms.CheckBox
    Friend WithEvents CmdPlotStamp As System.Windows.Forms.Button
    Friend WithEvents LblPropertyGridOverlay As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The Finally block makes sure the base form is disposed even if disposing the
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

End Class
End Namespace
