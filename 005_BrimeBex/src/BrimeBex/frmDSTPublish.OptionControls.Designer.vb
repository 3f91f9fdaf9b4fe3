Namespace BrimeBex
Partial Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    Friend WithEvents chPlotStamp As System.Windows.Forms.CheckBox
    Friend WithEvents chPublishInBackground As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmExpandAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCollapseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chPlotTitleBlock As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents btnCloseWithoutSave As System.Windows.Forms.Button
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents grMergePDF As System.Windows.Forms.GroupBox
    Friend WithEvents txAllInOneFileName As System.Windows.Forms.TextBox
    Friend WithEvents grDrawingsOptions As System.Windows.Forms.GroupBox
    Friend WithEvents opLayoutsInFolderName As System.Windows.Forms.RadioButton
    Friend WithEvents opLayoutsInDwgName As System.Windows.Forms.RadioButton
    Friend WithEvents grSheetSetOptions As System.Windows.Forms.GroupBox
    Friend WithEvents opSheetsInSubSet As System.Windows.Forms.RadioButton
    Friend WithEvents opSheetsInDwgName As System.Windows.Forms.RadioButton
    Friend WithEvents opCustom As System.Windows.Forms.RadioButton
    Friend WithEvents opAllInOne As System.Windows.Forms.RadioButton
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txTitleBlockName As System.Windows.Forms.TextBox
    Friend WithEvents lbDesc As System.Windows.Forms.Label
    Friend WithEvents lbDescPageSetups As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txProperties As System.Windows.Forms.ListView
    Friend WithEvents colFieldName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFieldValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmnuFormula As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents opSheetsInShSet As System.Windows.Forms.RadioButton
    Friend WithEvents cmdLoadLisp As System.Windows.Forms.Button
    Friend WithEvents chPDFSHX As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace
