Namespace BrimeBex
Partial Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    Friend WithEvents AbortButton As System.Windows.Forms.Button
    Friend WithEvents DstTreeView As System.Windows.Forms.TreeView
    Friend WithEvents OpenButton As System.Windows.Forms.Button
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents TreeContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PageSetupComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PlotStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PageSetupLabel As System.Windows.Forms.Label
    Friend WithEvents PaperSizeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PaperSizeLabel As System.Windows.Forms.Label
    Friend WithEvents PublishButton As System.Windows.Forms.Button
    Friend WithEvents PreviewFilenameCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents BrowseOutFolderButton As System.Windows.Forms.Button
    Friend WithEvents OutputFolderLabel As System.Windows.Forms.Label
    Friend WithEvents CreateSubsetFolderCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PlotterDescLabel As System.Windows.Forms.Label
    Friend WithEvents BrowsePageSetupsButton As System.Windows.Forms.Button
    Friend WithEvents PageSetupsLabel As System.Windows.Forms.Label
    Friend WithEvents PlottersLabel As System.Windows.Forms.Label
    Friend WithEvents PlottersComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents CheckUncheckAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreLogButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents FormulaTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ActivateButton As System.Windows.Forms.Button
    Friend WithEvents OpenDrawingFolderMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenOutputButton As System.Windows.Forms.Button
    Friend WithEvents OpenDrawingMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents OutputFolderComboBox As ComboBox
    Friend WithEvents DwgForPageSetupComboBox As ComboBox
    Friend WithEvents OpenContextMenu As ContextMenuStrip
    Friend WithEvents AddSheetSetMenuItem As ToolStripMenuItem
    Friend WithEvents AddDwgsMenuItem As ToolStripMenuItem
    Friend WithEvents AddDsdMenuItem As ToolStripMenuItem
    Friend WithEvents FirstSeparator As ToolStripSeparator
    Friend WithEvents AddFolderMenuItem As ToolStripMenuItem
    Friend WithEvents SecondSeparator As ToolStripSeparator
    Friend WithEvents RemoveSelectedMenuItem As ToolStripMenuItem
    Friend WithEvents MergePdfCheckBox As CheckBox
    Friend WithEvents AddCurrentMenuItem As ToolStripMenuItem
    Friend WithEvents AddAllCurrentDwgsMenuItem As ToolStripMenuItem
    Friend WithEvents PlotStampCheckBox As CheckBox
End Class
End Namespace
