Namespace BrimeBex
Partial Class frmDSTPublish
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim componentResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDSTPublish))
        Me.AbortButton = New System.Windows.Forms.Button()
        Me.DstTreeView = New System.Windows.Forms.TreeView()
        Me.ImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.TreeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.CheckUncheckAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDrawingFolderMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDrawingMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveSelectedMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TsmExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmCollapseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.PageSetupComboBox = New System.Windows.Forms.ComboBox()
        Me.PlotStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.PageSetupLabel = New System.Windows.Forms.Label()
        Me.PaperSizeComboBox = New System.Windows.Forms.ComboBox()
        Me.PaperSizeLabel = New System.Windows.Forms.Label()
        Me.PreviewFilenameCheckBox = New System.Windows.Forms.CheckBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.CmdPlotStamp = New System.Windows.Forms.Button()
        Me.PlottersLabel = New System.Windows.Forms.Label()
        Me.PlottersComboBox = New System.Windows.Forms.ComboBox()
        Me.DwgForPageSetupComboBox = New System.Windows.Forms.ComboBox()
        Me.LbDescPageSetups = New System.Windows.Forms.Label()
        Me.BrowsePageSetupsButton = New System.Windows.Forms.Button()
        Me.PageSetupsLabel = New System.Windows.Forms.Label()
        Me.PlotStampCheckBox = New System.Windows.Forms.CheckBox()
        Me.PlotterDescLabel = New System.Windows.Forms.Label()
        Me.CmdLoadLisp = New System.Windows.Forms.Button()
        Me.ChPublishInBackground = New System.Windows.Forms.CheckBox()
        Me.BrowseOutFolderButton = New System.Windows.Forms.Button()
        Me.OutputFolderLabel = New System.Windows.Forms.Label()
        Me.CreateSubsetFolderCheckBox = New System.Windows.Forms.CheckBox()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ChStartUp = New System.Windows.Forms.CheckBox()
        Me.OpenButton = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.LblPropertyGridOverlay = New System.Windows.Forms.Label()
        Me.TxProperties = New System.Windows.Forms.ListView()
        Me.ColFieldName = New System.Windows.Forms.ColumnHeader()
        Me.ColFieldValue = New System.Windows.Forms.ColumnHeader()
        Me.FormulaTextBox = New System.Windows.Forms.RichTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TxTitleBlockName = New System.Windows.Forms.TextBox()
        Me.LbDesc = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ChPlotTitleBlock = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PreLogButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.BtnNew = New System.Windows.Forms.Button()
        Me.BtnSaveAs = New System.Windows.Forms.Button()
        Me.BtnOpen = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.ChPDFSHX = New System.Windows.Forms.CheckBox()
        Me.ActivateButton = New System.Windows.Forms.Button()
        Me.OpenOutputButton = New System.Windows.Forms.Button()
        Me.OutputFolderComboBox = New System.Windows.Forms.ComboBox()
        Me.OpenContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.AddSheetSetMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddDwgsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddFolderMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddDsdMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddCurrentMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddAllCurrentDwgsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergePdfCheckBox = New System.Windows.Forms.CheckBox()
        Me.PublishButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GrMergePDF = New System.Windows.Forms.GroupBox()
        Me.TxAllInOneFileName = New System.Windows.Forms.TextBox()
        Me.GrDrawingsOptions = New System.Windows.Forms.GroupBox()
        Me.OpLayoutsInFolderName = New System.Windows.Forms.RadioButton()
        Me.OpLayoutsInDwgName = New System.Windows.Forms.RadioButton()
        Me.GrSheetSetOptions = New System.Windows.Forms.GroupBox()
        Me.OpSheetsInShSet = New System.Windows.Forms.RadioButton()
        Me.OpSheetsInSubSet = New System.Windows.Forms.RadioButton()
        Me.OpSheetsInDwgName = New System.Windows.Forms.RadioButton()
        Me.OpCustom = New System.Windows.Forms.RadioButton()
        Me.OpAllInOne = New System.Windows.Forms.RadioButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.BtnCloseWithoutSave = New System.Windows.Forms.Button()
        Me.CmnuFormula = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TreeContextMenu.SuspendLayout()
        Me.OptionsGroupBox.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.OpenContextMenu.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GrMergePDF.SuspendLayout()
        Me.GrDrawingsOptions.SuspendLayout()
        Me.GrSheetSetOptions.SuspendLayout()
        Me.CmnuFormula.SuspendLayout()
        Me.SuspendLayout()
        '
        'AbortButton
        '
        Me.AbortButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AbortButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.AbortButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AbortButton.Location = New System.Drawing.Point(1138, 705)
        Me.AbortButton.Name = Resources.LabelStrings.AbortButtonName()
        Me.AbortButton.Size = New System.Drawing.Size(88, 36)
        Me.AbortButton.TabIndex = 0
        Me.AbortButton.Text = Resources.LabelStrings.AbortButtonText()
        Me.AbortButton.UseVisualStyleBackColor = True
        '
        'DstTreeView
        '
        Me.DstTreeView.CheckBoxes = True
        Me.DstTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DstTreeView.FullRowSelect = True
        Me.DstTreeView.HideSelection = False
        Me.DstTreeView.ImageIndex = 0
        Me.DstTreeView.ImageList = Me.ImageList
        Me.DstTreeView.Location = New System.Drawing.Point(3, 48)
        Me.DstTreeView.Name = Resources.LabelStrings.DstTreeViewName()
        Me.DstTreeView.SelectedImageIndex = 0
        Me.DstTreeView.ShowNodeToolTips = True
        Me.DstTreeView.Size = New System.Drawing.Size(339, 595)
        Me.DstTreeView.TabIndex = 1
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'TreeContextMenu
        '
        Me.TreeContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckUncheckAllMenuItem, Me.OpenDrawingFolderMenuItem, Me.OpenDrawingMenuItem, Me.SecondSeparator, Me.RemoveSelectedMenuItem, Me.ToolStripSeparator4, Me.TsmExpandAll, Me.TsmCollapseAll})
        Me.TreeContextMenu.Name = Resources.LabelStrings.ContextMenuName()
        Me.TreeContextMenu.Size = New System.Drawing.Size(297, 148)
        '
        'CheckUncheckAllMenuItem
        '
        Me.CheckUncheckAllMenuItem.Name = Resources.LabelStrings.CheckUncheckAllMenuItemName()
        Me.CheckUncheckAllMenuItem.Size = New System.Drawing.Size(296, 22)
        Me.CheckUncheckAllMenuItem.Text = Resources.LabelStrings.CheckUncheckAllMenuItemText()
        '
        'OpenDrawingFolderMenuItem
        '
        Me.OpenDrawingFolderMenuItem.Name = Resources.LabelStrings.OpenDrawingFolderMenuItemName()
        Me.OpenDrawingFolderMenuItem.Size = New System.Drawing.Size(296, 22)
        Me.OpenDrawingFolderMenuItem.Text = Resources.LabelStrings.OpenDrawingFolderMenuItemText()
        '
        'OpenDrawingMenuItem
        '
        Me.OpenDrawingMenuItem.Name = Resources.LabelStrings.OpenDrawingMenuItemName()
        Me.OpenDrawingMenuItem.Size = New System.Drawing.Size(296, 22)
        Me.OpenDrawingMenuItem.Text = Resources.LabelStrings.OpenDrawingMenuItemText()
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = Resources.LabelStrings.SecondSeparatorName()
        Me.SecondSeparator.Size = New System.Drawing.Size(293, 6)
        '
        'RemoveSelectedMenuItem
        '
        Me.RemoveSelectedMenuItem.Name = Resources.LabelStrings.RemoveSelectedMenuItemName()
        Me.RemoveSelectedMenuItem.Size = New System.Drawing.Size(296, 22)
        Me.RemoveSelectedMenuItem.Text = Resources.LabelStrings.RemoveSelectedMenuItemText()
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = Resources.LabelStrings.ToolStripSeparator4Name()
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(293, 6)
        '
        'TsmExpandAll
        '
        Me.TsmExpandAll.Name = Resources.LabelStrings.TsmExpandAllName()
        Me.TsmExpandAll.Size = New System.Drawing.Size(296, 22)
        Me.TsmExpandAll.Text = Resources.LabelStrings.TsmExpandAllText()
        '
        'TsmCollapseAll
        '
        Me.TsmCollapseAll.Name = Resources.LabelStrings.TsmCollapseAllName()
        Me.TsmCollapseAll.Size = New System.Drawing.Size(296, 22)
        Me.TsmCollapseAll.Text = Resources.LabelStrings.TsmCollapseAllText()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderLabel.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(6, 20)
        Me.HeaderLabel.Name = Resources.LabelStrings.HeaderLabelName()
        Me.HeaderLabel.Size = New System.Drawing.Size(391, 71)
        Me.HeaderLabel.TabIndex = 5
        Me.HeaderLabel.Text = componentResources.GetString(Resources.LabelStrings.HeaderLabelTextKey())
        '
        'InstructionLabel
        '
        Me.InstructionLabel.AutoSize = True
        Me.InstructionLabel.Location = New System.Drawing.Point(14, 50)
        Me.InstructionLabel.Name = Resources.LabelStrings.InstructionLabelName()
        Me.InstructionLabel.Size = New System.Drawing.Size(68, 13)
        Me.InstructionLabel.TabIndex = 7
        Me.InstructionLabel.Text = Resources.LabelStrings.InstructionLabelText()
        '
        'PageSetupComboBox
        '
        Me.PageSetupComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PageSetupComboBox.FormattingEnabled = True
        Me.PageSetupComboBox.Location = New System.Drawing.Point(97, 48)
        Me.PageSetupComboBox.Name = Resources.LabelStrings.PageSetupComboBoxName()
        Me.PageSetupComboBox.Size = New System.Drawing.Size(344, 21)
        Me.PageSetupComboBox.TabIndex = 9
        '
        'PlotStyleComboBox
        '
        Me.PlotStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlotStyleComboBox.FormattingEnabled = True
        Me.PlotStyleComboBox.Location = New System.Drawing.Point(99, 147)
        Me.PlotStyleComboBox.Name = Resources.LabelStrings.PlotStyleComboBoxName()
        Me.PlotStyleComboBox.Size = New System.Drawing.Size(342, 21)
        Me.PlotStyleComboBox.TabIndex = 11
        Me.ToolTip.SetToolTip(Me.PlotStyleComboBox, Resources.LabelStrings.PlotStyleComboBoxToolTip())
        '
        'PageSetupLabel
        '
        Me.PageSetupLabel.AutoSize = True
        Me.PageSetupLabel.Location = New System.Drawing.Point(14, 152)
        Me.PageSetupLabel.Name = Resources.LabelStrings.PageSetupLabelName()
        Me.PageSetupLabel.Size = New System.Drawing.Size(69, 13)
        Me.PageSetupLabel.TabIndex = 10
        Me.PageSetupLabel.Text = Resources.LabelStrings.PageSetupLabelText()
        '
        'PaperSizeComboBox
        '
        Me.PaperSizeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaperSizeComboBox.FormattingEnabled = True
        Me.PaperSizeComboBox.Location = New System.Drawing.Point(99, 173)
        Me.PaperSizeComboBox.Name = Resources.LabelStrings.PaperSizeComboBoxName()
        Me.PaperSizeComboBox.Size = New System.Drawing.Size(342, 21)
        Me.PaperSizeComboBox.TabIndex = 12
        Me.ToolTip.SetToolTip(Me.PaperSizeComboBox, Resources.LabelStrings.PaperSizeComboBoxToolTip())
        '
        'PaperSizeLabel
        '
        Me.PaperSizeLabel.AutoSize = True
        Me.PaperSizeLabel.Location = New System.Drawing.Point(14, 177)
        Me.PaperSizeLabel.Name = Resources.LabelStrings.PaperSizeLabelName()
        Me.PaperSizeLabel.Size = New System.Drawing.Size(76, 13)
        Me.PaperSizeLabel.TabIndex = 12
        Me.PaperSizeLabel.Text = Resources.LabelStrings.PaperSizeLabelText()
        '
        'PreviewFilenameCheckBox
        '
        Me.PreviewFilenameCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreviewFilenameCheckBox.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PreviewFilenameCheckBox.Location = New System.Drawing.Point(12, 134)
        Me.PreviewFilenameCheckBox.Name = Resources.LabelStrings.PreviewFilenameCheckBoxName()
        Me.PreviewFilenameCheckBox.Size = New System.Drawing.Size(382, 28)
        Me.PreviewFilenameCheckBox.TabIndex = 6
        Me.PreviewFilenameCheckBox.Text = Resources.LabelStrings.PreviewFilenameCheckBoxText()
        Me.PreviewFilenameCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsGroupBox.Controls.Add(Me.CmdPlotStamp)
        Me.OptionsGroupBox.Controls.Add(Me.PageSetupComboBox)
        Me.OptionsGroupBox.Controls.Add(Me.PlottersLabel)
        Me.OptionsGroupBox.Controls.Add(Me.PlotStyleComboBox)
        Me.OptionsGroupBox.Controls.Add(Me.PlottersComboBox)
        Me.OptionsGroupBox.Controls.Add(Me.DwgForPageSetupComboBox)
        Me.OptionsGroupBox.Controls.Add(Me.PaperSizeLabel)
        Me.OptionsGroupBox.Controls.Add(Me.PageSetupLabel)
        Me.OptionsGroupBox.Controls.Add(Me.PaperSizeComboBox)
        Me.OptionsGroupBox.Controls.Add(Me.LbDescPageSetups)
        Me.OptionsGroupBox.Controls.Add(Me.InstructionLabel)
        Me.OptionsGroupBox.Controls.Add(Me.BrowsePageSetupsButton)
        Me.OptionsGroupBox.Controls.Add(Me.PageSetupsLabel)
        Me.OptionsGroupBox.Controls.Add(Me.PlotStampCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.PlotterDescLabel)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(768, 12)
        Me.OptionsGroupBox.Name = Resources.LabelStrings.OptionsGroupBoxName()
        Me.OptionsGroupBox.Size = New System.Drawing.Size(454, 200)
        Me.OptionsGroupBox.TabIndex = 9
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = Resources.LabelStrings.OptionsGroupBoxText()
        '
        'CmdPlotStamp
        '
        Me.CmdPlotStamp.Location = New System.Drawing.Point(359, 90)
        Me.CmdPlotStamp.Name = Resources.LabelStrings.CmdPlotStampName()
        Me.CmdPlotStamp.Size = New System.Drawing.Size(82, 26)
        Me.CmdPlotStamp.TabIndex = 26
        Me.CmdPlotStamp.Text = Resources.LabelStrings.CmdPlotStampText()
        Me.CmdPlotStamp.UseVisualStyleBackColor = True
        '
        'PlottersLabel
        '
        Me.PlottersLabel.AutoSize = True
        Me.PlottersLabel.Location = New System.Drawing.Point(14, 125)
        Me.PlottersLabel.Name = Resources.LabelStrings.PlottersLabelName()
        Me.PlottersLabel.Size = New System.Drawing.Size(55, 13)
        Me.PlottersLabel.TabIndex = 25
        Me.PlottersLabel.Text = Resources.LabelStrings.PlottersLabelText()
        '
        'PlottersComboBox
        '
        Me.PlottersComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlottersComboBox.FormattingEnabled = True
        Me.PlottersComboBox.Location = New System.Drawing.Point(99, 120)
        Me.PlottersComboBox.Name = Resources.LabelStrings.PlottersComboBoxName()
        Me.PlottersComboBox.Size = New System.Drawing.Size(342, 21)
        Me.PlottersComboBox.TabIndex = 10
        Me.ToolTip.SetToolTip(Me.PlottersComboBox, Resources.LabelStrings.PlottersComboBoxToolTip())
        '
        'DwgForPageSetupComboBox
        '
        Me.DwgForPageSetupComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DwgForPageSetupComboBox.FormattingEnabled = True
        Me.DwgForPageSetupComboBox.Items.AddRange(New Object() {Resources.LabelStrings.DwgForPageSetupComboBoxItem()})
        Me.DwgForPageSetupComboBox.Location = New System.Drawing.Point(168, 19)
        Me.DwgForPageSetupComboBox.Name = Resources.LabelStrings.DwgForPageSetupComboBoxName()
        Me.DwgForPageSetupComboBox.Size = New System.Drawing.Size(187, 21)
        Me.DwgForPageSetupComboBox.TabIndex = 7
        '
        'LbDescPageSetups
        '
        Me.LbDescPageSetups.AutoSize = True
        Me.LbDescPageSetups.ForeColor = System.Drawing.Color.Red
        Me.LbDescPageSetups.Location = New System.Drawing.Point(90, 89)
        Me.LbDescPageSetups.Name = Resources.LabelStrings.LbDescPageSetupsName()
        Me.LbDescPageSetups.Size = New System.Drawing.Size(16, 13)
        Me.LbDescPageSetups.TabIndex = 7
        Me.LbDescPageSetups.Text = Resources.LabelStrings.DescriptionMarkText()
        '
        'BrowsePageSetupsButton
        '
        Me.BrowsePageSetupsButton.Location = New System.Drawing.Point(361, 15)
        Me.BrowsePageSetupsButton.Name = Resources.LabelStrings.BrowsePageSetupsButtonName()
        Me.BrowsePageSetupsButton.Size = New System.Drawing.Size(82, 26)
        Me.BrowsePageSetupsButton.TabIndex = 8
        Me.BrowsePageSetupsButton.Text = Resources.LabelStrings.BrowseText()
        Me.BrowsePageSetupsButton.UseVisualStyleBackColor = True
        '
        'PageSetupsLabel
        '
        Me.PageSetupsLabel.AutoSize = True
        Me.PageSetupsLabel.Location = New System.Drawing.Point(11, 23)
        Me.PageSetupsLabel.Name = Resources.LabelStrings.PageSetupsLabelName()
        Me.PageSetupsLabel.Size = New System.Drawing.Size(154, 13)
        Me.PageSetupsLabel.TabIndex = 23
        Me.PageSetupsLabel.Text = Resources.LabelStrings.PageSetupsLabelText()
        '
        'PlotStampCheckBox
        '
        Me.PlotStampCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PlotStampCheckBox.AutoSize = True
        Me.PlotStampCheckBox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PlotStampCheckBox.Location = New System.Drawing.Point(366, 72)
        Me.PlotStampCheckBox.Name = Resources.LabelStrings.PlotStampCheckBoxName()
        Me.PlotStampCheckBox.Size = New System.Drawing.Size(75, 17)
        Me.PlotStampCheckBox.TabIndex = 25
        Me.PlotStampCheckBox.Text = Resources.LabelStrings.PlotStampCheckBoxText()
        Me.PlotStampCheckBox.UseVisualStyleBackColor = True
        '
        'PlotterDescLabel
        '
        Me.PlotterDescLabel.Location = New System.Drawing.Point(14, 72)
        Me.PlotterDescLabel.Name = Resources.LabelStrings.PlotterDescLabelName()
        Me.PlotterDescLabel.Size = New System.Drawing.Size(427, 44)
        Me.PlotterDescLabel.TabIndex = 21
        Me.PlotterDescLabel.Text = Resources.LabelStrings.PlotterDescLabelText()
        '
        'CmdLoadLisp
        '
        Me.CmdLoadLisp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdLoadLisp.Image = Global.AddInBridge.Images.Progfiles_24x
        Me.CmdLoadLisp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdLoadLisp.Location = New System.Drawing.Point(765, 669)
        Me.CmdLoadLisp.Name = Resources.LabelStrings.CmdLoadLispName()
        Me.CmdLoadLisp.Size = New System.Drawing.Size(260, 32)
        Me.CmdLoadLisp.TabIndex = 26
        Me.CmdLoadLisp.Text = Resources.LabelStrings.CmdLoadLispText()
        Me.CmdLoadLisp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdLoadLisp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdLoadLisp.UseVisualStyleBackColor = True
        '
        'ChPublishInBackground
        '
        Me.ChPublishInBackground.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChPublishInBackground.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChPublishInBackground.Location = New System.Drawing.Point(1030, 668)
        Me.ChPublishInBackground.Margin = New System.Windows.Forms.Padding(0)
        Me.ChPublishInBackground.Name = Resources.LabelStrings.ChPublishInBackgroundName()
        Me.ChPublishInBackground.Size = New System.Drawing.Size(191, 33)
        Me.ChPublishInBackground.TabIndex = 25
        Me.ChPublishInBackground.Text = Resources.LabelStrings.ChPublishInBackgroundText()
        Me.ChPublishInBackground.UseVisualStyleBackColor = True
        '
        'BrowseOutFolderButton
        '
        Me.BrowseOutFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseOutFolderButton.Location = New System.Drawing.Point(368, 14)
        Me.BrowseOutFolderButton.Name = Resources.LabelStrings.BrowseOutFolderButtonName()
        Me.BrowseOutFolderButton.Size = New System.Drawing.Size(75, 30)
        Me.BrowseOutFolderButton.TabIndex = 16
        Me.BrowseOutFolderButton.Text = Resources.LabelStrings.BrowseText()
        Me.BrowseOutFolderButton.UseVisualStyleBackColor = True
        '
        'OutputFolderLabel
        '
        Me.OutputFolderLabel.AutoSize = True
        Me.OutputFolderLabel.Location = New System.Drawing.Point(11, 22)
        Me.OutputFolderLabel.Name = Resources.LabelStrings.OutputFolderLabelName()
        Me.OutputFolderLabel.Size = New System.Drawing.Size(68, 13)
        Me.OutputFolderLabel.TabIndex = 18
        Me.OutputFolderLabel.Text = Resources.LabelStrings.OutputFolderLabelText()
        '
        'CreateSubsetFolderCheckBox
        '
        Me.CreateSubsetFolderCheckBox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CreateSubsetFolderCheckBox.Location = New System.Drawing.Point(13, 44)
        Me.CreateSubsetFolderCheckBox.Name = Resources.LabelStrings.CreateSubsetFolderCheckBoxName()
        Me.CreateSubsetFolderCheckBox.Size = New System.Drawing.Size(302, 41)
        Me.CreateSubsetFolderCheckBox.TabIndex = 13
        Me.CreateSubsetFolderCheckBox.Text = Resources.LabelStrings.CreateSubsetFolderCheckBoxText()
        Me.CreateSubsetFolderCheckBox.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CreateSubsetFolderCheckBox.UseVisualStyleBackColor = True
        '
        'SplitContainer
        '
        Me.SplitContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer.IsSplitterFixed = True
        Me.SplitContainer.Location = New System.Drawing.Point(10, 12)
        Me.SplitContainer.Name = Resources.LabelStrings.SplitContainerName()
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.GroupBox5)
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.GroupBox4)
        Me.SplitContainer.Size = New System.Drawing.Size(752, 687)
        Me.SplitContainer.SplitterDistance = 345
        Me.SplitContainer.TabIndex = 1
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ChStartUp)
        Me.GroupBox5.Controls.Add(Me.DstTreeView)
        Me.GroupBox5.Controls.Add(Me.OpenButton)
        Me.GroupBox5.Controls.Add(Me.PictureBox1)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox5.Name = Resources.LabelStrings.GroupBox5Name()
        Me.GroupBox5.Size = New System.Drawing.Size(345, 687)
        Me.GroupBox5.TabIndex = 28
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = Resources.LabelStrings.GroupBox5Text()
        '
        'ChStartUp
        '
        Me.ChStartUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ChStartUp.AutoSize = True
        Me.ChStartUp.Location = New System.Drawing.Point(11, 656)
        Me.ChStartUp.Name = Resources.LabelStrings.ChStartUpName()
        Me.ChStartUp.Size = New System.Drawing.Size(281, 17)
        Me.ChStartUp.TabIndex = 4
        Me.ChStartUp.Text = Resources.LabelStrings.ChStartUpText()
        Me.ToolTip.SetToolTip(Me.ChStartUp, Resources.LabelStrings.ChStartUpText())
        Me.ChStartUp.UseVisualStyleBackColor = True
        '
        'OpenButton
        '
        Me.OpenButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.OpenButton.Image = Global.AddInBridge.Images.List_Bullets_24
        Me.OpenButton.Location = New System.Drawing.Point(3, 16)
        Me.OpenButton.Name = Resources.LabelStrings.OpenButtonName()
        Me.OpenButton.Size = New System.Drawing.Size(339, 32)
        Me.OpenButton.TabIndex = 2
        Me.OpenButton.Text = Resources.LabelStrings.OpenButtonText()
        Me.OpenButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.OpenButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.OpenButton.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PictureBox1.Location = New System.Drawing.Point(3, 643)
        Me.PictureBox1.Name = Resources.LabelStrings.PictureBox1Name()
        Me.PictureBox1.Size = New System.Drawing.Size(339, 41)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.LblPropertyGridOverlay)
        Me.GroupBox4.Controls.Add(Me.TxProperties)
        Me.GroupBox4.Controls.Add(Me.HeaderLabel)
        Me.GroupBox4.Controls.Add(Me.FormulaTextBox)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.GroupBox3)
        Me.GroupBox4.Controls.Add(Me.PreviewFilenameCheckBox)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox4.Name = Resources.LabelStrings.GroupBox4Name()
        Me.GroupBox4.Size = New System.Drawing.Size(403, 687)
        Me.GroupBox4.TabIndex = 27
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = Resources.LabelStrings.GroupBox4Text()
        '
        'LblPropertyGridOverlay
        '
        Me.LblPropertyGridOverlay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPropertyGridOverlay.AutoSize = True
        Me.LblPropertyGridOverlay.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblPropertyGridOverlay.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPropertyGridOverlay.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.LblPropertyGridOverlay.Location = New System.Drawing.Point(58, 294)
        Me.LblPropertyGridOverlay.Name = Resources.LabelStrings.LblPropertyGridOverlayName()
        Me.LblPropertyGridOverlay.Size = New System.Drawing.Size(233, 40)
        Me.LblPropertyGridOverlay.TabIndex = 31
        Me.LblPropertyGridOverlay.Text = Resources.LabelStrings.LblPropertyGridOverlayText()
        Me.LblPropertyGridOverlay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TxProperties
        '
        Me.TxProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxProperties.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColFieldName, Me.ColFieldValue})
        Me.TxProperties.GridLines = True
        Me.TxProperties.HideSelection = False
        Me.TxProperties.LabelEdit = True
        Me.TxProperties.Location = New System.Drawing.Point(9, 243)
        Me.TxProperties.MinimumSize = New System.Drawing.Size(4, 100)
        Me.TxProperties.MultiSelect = False
        Me.TxProperties.Name = Resources.LabelStrings.TxPropertiesName()
        Me.TxProperties.Size = New System.Drawing.Size(385, 212)
        Me.TxProperties.TabIndex = 28
        Me.TxProperties.UseCompatibleStateImageBehavior = False
        Me.TxProperties.View = System.Windows.Forms.View.Details
        '
        'ColFieldName
        '
        Me.ColFieldName.Text = Resources.LabelStrings.ColFieldNameText()
        Me.ColFieldName.Width = 150
        '
        'ColFieldValue
        '
        Me.ColFieldValue.Text = Resources.LabelStrings.ColFieldValueText()
        Me.ColFieldValue.Width = 200
        '
        'FormulaTextBox
        '
        Me.FormulaTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FormulaTextBox.DetectUrls = False
        Me.FormulaTextBox.Enabled = False
        Me.FormulaTextBox.Location = New System.Drawing.Point(9, 90)
        Me.FormulaTextBox.Multiline = False
        Me.FormulaTextBox.Name = Resources.LabelStrings.FormulaTextBoxName()
        Me.FormulaTextBox.Size = New System.Drawing.Size(385, 34)
        Me.FormulaTextBox.TabIndex = 5
        Me.FormulaTextBox.Text = Resources.LabelStrings.FormulaTextBoxText()
        Me.FormulaTextBox.WordWrap = False
        '
        'Label12
        '
        Me.Label12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.Location = New System.Drawing.Point(9, 188)
        Me.Label12.Name = Resources.LabelStrings.Label12Name()
        Me.Label12.Size = New System.Drawing.Size(385, 52)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = componentResources.GetString(Resources.LabelStrings.Label12TextKey())
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.TxTitleBlockName)
        Me.GroupBox3.Controls.Add(Me.LbDesc)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.ChPlotTitleBlock)
        Me.GroupBox3.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 549)
        Me.GroupBox3.Name = Resources.LabelStrings.GroupBox3Name()
        Me.GroupBox3.Size = New System.Drawing.Size(394, 138)
        Me.GroupBox3.TabIndex = 27
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = Resources.LabelStrings.GroupBox3Text()
        '
        'TxTitleBlockName
        '
        Me.TxTitleBlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxTitleBlockName.Location = New System.Drawing.Point(16, 42)
        Me.TxTitleBlockName.Name = Resources.LabelStrings.TxTitleBlockNameName()
        Me.TxTitleBlockName.Size = New System.Drawing.Size(359, 20)
        Me.TxTitleBlockName.TabIndex = 14
        '
        'LbDesc
        '
        Me.LbDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbDesc.ForeColor = System.Drawing.Color.Red
        Me.LbDesc.Location = New System.Drawing.Point(14, 100)
        Me.LbDesc.Name = Resources.LabelStrings.LbDescName()
        Me.LbDesc.Size = New System.Drawing.Size(374, 30)
        Me.LbDesc.TabIndex = 5
        Me.LbDesc.Text = Resources.LabelStrings.DescriptionMarkText()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 21)
        Me.Label6.Name = Resources.LabelStrings.Label6Name()
        Me.Label6.Size = New System.Drawing.Size(133, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = Resources.LabelStrings.Label6Text()
        '
        'ChPlotTitleBlock
        '
        Me.ChPlotTitleBlock.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChPlotTitleBlock.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChPlotTitleBlock.Location = New System.Drawing.Point(14, 68)
        Me.ChPlotTitleBlock.Name = Resources.LabelStrings.ChPlotTitleBlockName()
        Me.ChPlotTitleBlock.Size = New System.Drawing.Size(361, 31)
        Me.ChPlotTitleBlock.TabIndex = 13
        Me.ChPlotTitleBlock.Text = Resources.LabelStrings.ChPlotTitleBlockText()
        Me.ChPlotTitleBlock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ChPlotTitleBlock.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font(Resources.LabelStrings.DefaultFontName(), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(9, 166)
        Me.Label10.Name = Resources.LabelStrings.Label10Name()
        Me.Label10.Size = New System.Drawing.Size(171, 13)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = Resources.LabelStrings.Label10Text()
        '
        'PreLogButton
        '
        Me.PreLogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreLogButton.Location = New System.Drawing.Point(739, 705)
        Me.PreLogButton.Name = Resources.LabelStrings.PreLogButtonName()
        Me.PreLogButton.Size = New System.Drawing.Size(119, 36)
        Me.PreLogButton.TabIndex = 3
        Me.PreLogButton.Text = Resources.LabelStrings.PreLogButtonText()
        Me.PreLogButton.UseVisualStyleBackColor = True
        '
        'BtnNew
        '
        Me.BtnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnNew.FlatAppearance.BorderSize = 0
        Me.BtnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnNew.Image = Global.AddInBridge.Images.Prefences_24x
        Me.BtnNew.Location = New System.Drawing.Point(118, 709)
        Me.BtnNew.Name = Resources.LabelStrings.BtnNewName()
        Me.BtnNew.Size = New System.Drawing.Size(28, 28)
        Me.BtnNew.TabIndex = 4
        Me.BtnNew.TabStop = False
        Me.ToolTip.SetToolTip(Me.BtnNew, Resources.LabelStrings.BtnNewToolTip())
        Me.BtnNew.UseVisualStyleBackColor = True
        '
        'BtnSaveAs
        '
        Me.BtnSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnSaveAs.FlatAppearance.BorderSize = 0
        Me.BtnSaveAs.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveAs.Image = Global.AddInBridge.Images.Continue_24x
        Me.BtnSaveAs.Location = New System.Drawing.Point(303, 709)
        Me.BtnSaveAs.Name = Resources.LabelStrings.BtnSaveAsName()
        Me.BtnSaveAs.Size = New System.Drawing.Size(90, 28)
        Me.BtnSaveAs.TabIndex = 4
        Me.BtnSaveAs.TabStop = False
        Me.BtnSaveAs.Text = Resources.LabelStrings.BtnSaveAsText()
        Me.BtnSaveAs.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip.SetToolTip(Me.BtnSaveAs, Resources.LabelStrings.BtnSaveAsText())
        Me.BtnSaveAs.UseVisualStyleBackColor = True
        '
        'BtnOpen
        '
        Me.BtnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnOpen.FlatAppearance.BorderSize = 0
        Me.BtnOpen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOpen.Image = Global.AddInBridge.Images.Delete_16x
        Me.BtnOpen.Location = New System.Drawing.Point(152, 709)
        Me.BtnOpen.Name = Resources.LabelStrings.BtnOpenName()
        Me.BtnOpen.Size = New System.Drawing.Size(28, 28)
        Me.BtnOpen.TabIndex = 4
        Me.BtnOpen.TabStop = False
        Me.ToolTip.SetToolTip(Me.BtnOpen, Resources.LabelStrings.BtnOpenToolTip())
        Me.BtnOpen.UseVisualStyleBackColor = True
        '
        'BtnSave
        '
        Me.BtnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnSave.FlatAppearance.BorderSize = 0
        Me.BtnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSave.Image = Global.AddInBridge.Images.pdf_lock
        Me.BtnSave.Location = New System.Drawing.Point(186, 709)
        Me.BtnSave.Name = Resources.LabelStrings.BtnSaveName()
        Me.BtnSave.Size = New System.Drawing.Size(109, 28)
        Me.BtnSave.TabIndex = 4
        Me.BtnSave.TabStop = False
        Me.BtnSave.Text = Resources.LabelStrings.BtnSaveText()
        Me.BtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip.SetToolTip(Me.BtnSave, Resources.LabelStrings.BtnSaveToolTip())
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'ChPDFSHX
        '
        Me.ChPDFSHX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChPDFSHX.AutoSize = True
        Me.ChPDFSHX.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ChPDFSHX.Location = New System.Drawing.Point(361, 56)
        Me.ChPDFSHX.Name = Resources.LabelStrings.ChPDFSHXName()
        Me.ChPDFSHX.Size = New System.Drawing.Size(69, 17)
        Me.ChPDFSHX.TabIndex = 27
        Me.ChPDFSHX.Text = Resources.LabelStrings.ChPDFSHXText()
        Me.ToolTip.SetToolTip(Me.ChPDFSHX, Resources.LabelStrings.ChPDFSHXToolTip())
        Me.ChPDFSHX.UseVisualStyleBackColor = True
        '
        'ActivateButton
        '
        Me.ActivateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActivateButton.Location = New System.Drawing.Point(620, 705)
        Me.ActivateButton.Name = Resources.LabelStrings.ActivateButtonName()
        Me.ActivateButton.Size = New System.Drawing.Size(110, 36)
        Me.ActivateButton.TabIndex = 4
        Me.ActivateButton.Text = Resources.LabelStrings.ActivateButtonText()
        Me.ActivateButton.UseVisualStyleBackColor = True
        '
        'OpenOutputButton
        '
        Me.OpenOutputButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OpenOutputButton.Location = New System.Drawing.Point(273, 14)
        Me.OpenOutputButton.Name = Resources.LabelStrings.OpenOutputButtonName()
        Me.OpenOutputButton.Size = New System.Drawing.Size(92, 30)
        Me.OpenOutputButton.TabIndex = 14
        Me.OpenOutputButton.Text = Resources.LabelStrings.OpenOutputButtonText()
        Me.OpenOutputButton.UseVisualStyleBackColor = True
        '
        'OutputFolderComboBox
        '
        Me.OutputFolderComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputFolderComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutputFolderComboBox.DropDownWidth = 350
        Me.OutputFolderComboBox.FormattingEnabled = True
        Me.OutputFolderComboBox.Items.AddRange(New Object() {Resources.LabelStrings.OutputFolderComboBoxItem()})
        Me.OutputFolderComboBox.Location = New System.Drawing.Point(93, 19)
        Me.OutputFolderComboBox.Name = Resources.LabelStrings.OutputFolderComboBoxName()
        Me.OutputFolderComboBox.Size = New System.Drawing.Size(176, 21)
        Me.OutputFolderComboBox.TabIndex = 13
        '
        'OpenContextMenu
        '
        Me.OpenContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSheetSetMenuItem, Me.AddDwgsMenuItem, Me.AddFolderMenuItem, Me.AddDsdMenuItem, Me.FirstSeparator, Me.AddCurrentMenuItem, Me.AddAllCurrentDwgsMenuItem})
        Me.OpenContextMenu.Name = Resources.LabelStrings.ContextMenuName()
        Me.OpenContextMenu.Size = New System.Drawing.Size(211, 142)
        '
        'AddSheetSetMenuItem
        '
        Me.AddSheetSetMenuItem.Name = Resources.LabelStrings.AddSheetSetMenuItemName()
        Me.AddSheetSetMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddSheetSetMenuItem.Text = Resources.LabelStrings.AddSheetSetText()
        '
        'AddDwgsMenuItem
        '
        Me.AddDwgsMenuItem.Name = Resources.LabelStrings.AddDwgsMenuItemName()
        Me.AddDwgsMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddDwgsMenuItem.Text = Resources.LabelStrings.AddDwgsText()
        '
        'AddFolderMenuItem
        '
        Me.AddFolderMenuItem.Name = Resources.LabelStrings.AddFolderMenuItemName()
        Me.AddFolderMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddFolderMenuItem.Text = Resources.LabelStrings.AddFolderText()
        '
        'AddDsdMenuItem
        '
        Me.AddDsdMenuItem.Name = Resources.LabelStrings.AddDsdMenuItemName()
        Me.AddDsdMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddDsdMenuItem.Text = Resources.LabelStrings.AddDsdText()
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = Resources.LabelStrings.FirstSeparatorName()
        Me.FirstSeparator.Size = New System.Drawing.Size(207, 6)
        '
        'AddCurrentMenuItem
        '
        Me.AddCurrentMenuItem.Name = Resources.LabelStrings.AddCurrentMenuItemName()
        Me.AddCurrentMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddCurrentMenuItem.Text = Resources.LabelStrings.AddCurrentText()
        '
        'AddAllCurrentDwgsMenuItem
        '
        Me.AddAllCurrentDwgsMenuItem.Name = Resources.LabelStrings.AddAllCurrentDwgsMenuItemName()
        Me.AddAllCurrentDwgsMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.AddAllCurrentDwgsMenuItem.Text = Resources.LabelStrings.AddAllCurrentDwgsText()
        '
        'MergePdfCheckBox
        '
        Me.MergePdfCheckBox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MergePdfCheckBox.Location = New System.Drawing.Point(13, 80)
        Me.MergePdfCheckBox.Name = Resources.LabelStrings.MergePdfCheckBoxName()
        Me.MergePdfCheckBox.Size = New System.Drawing.Size(256, 26)
        Me.MergePdfCheckBox.TabIndex = 25
        Me.MergePdfCheckBox.Text = Resources.LabelStrings.MergePdfCheckBoxText()
        Me.MergePdfCheckBox.UseVisualStyleBackColor = True
        '
        'PublishButton
        '
        Me.PublishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PublishButton.Enabled = False
        Me.PublishButton.Image = Global.AddInBridge.Images.Attachments_24x
        Me.PublishButton.Location = New System.Drawing.Point(867, 705)
        Me.PublishButton.Name = Resources.LabelStrings.PublishButtonName()
        Me.PublishButton.Size = New System.Drawing.Size(265, 36)
        Me.PublishButton.TabIndex = 17
        Me.PublishButton.Text = Resources.LabelStrings.PublishButtonText()
        Me.PublishButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PublishButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.PublishButton.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ChPDFSHX)
        Me.GroupBox2.Controls.Add(Me.MergePdfCheckBox)
        Me.GroupBox2.Controls.Add(Me.OutputFolderLabel)
        Me.GroupBox2.Controls.Add(Me.BrowseOutFolderButton)
        Me.GroupBox2.Controls.Add(Me.OpenOutputButton)
        Me.GroupBox2.Controls.Add(Me.OutputFolderComboBox)
        Me.GroupBox2.Controls.Add(Me.CreateSubsetFolderCheckBox)
        Me.GroupBox2.Controls.Add(Me.GrMergePDF)
        Me.GroupBox2.Location = New System.Drawing.Point(768, 212)
        Me.GroupBox2.Name = Resources.LabelStrings.GroupBox2Name()
        Me.GroupBox2.Size = New System.Drawing.Size(454, 250)
        Me.GroupBox2.TabIndex = 26
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = Resources.LabelStrings.GroupBox2Text()
        '
        'GrMergePDF
        '
        Me.GrMergePDF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrMergePDF.Controls.Add(Me.TxAllInOneFileName)
        Me.GrMergePDF.Controls.Add(Me.GrDrawingsOptions)
        Me.GrMergePDF.Controls.Add(Me.GrSheetSetOptions)
        Me.GrMergePDF.Controls.Add(Me.OpCustom)
        Me.GrMergePDF.Controls.Add(Me.OpAllInOne)
        Me.GrMergePDF.Controls.Add(Me.Label11)
        Me.GrMergePDF.Enabled = False
        Me.GrMergePDF.Location = New System.Drawing.Point(6, 88)
        Me.GrMergePDF.Name = Resources.LabelStrings.GrMergePDFName()
        Me.GrMergePDF.Size = New System.Drawing.Size(441, 162)
        Me.GrMergePDF.TabIndex = 26
        Me.GrMergePDF.TabStop = False
        '
        'TxAllInOneFileName
        '
        Me.TxAllInOneFileName.Location = New System.Drawing.Point(151, 19)
        Me.TxAllInOneFileName.Name = Resources.LabelStrings.TxAllInOneFileNameName()
        Me.TxAllInOneFileName.Size = New System.Drawing.Size(232, 20)
        Me.TxAllInOneFileName.TabIndex = 0
        '
        'GrDrawingsOptions
        '
        Me.GrDrawingsOptions.Controls.Add(Me.OpLayoutsInFolderName)
        Me.GrDrawingsOptions.Controls.Add(Me.OpLayoutsInDwgName)
        Me.GrDrawingsOptions.Location = New System.Drawing.Point(208, 67)
        Me.GrDrawingsOptions.Name = Resources.LabelStrings.GrDrawingsOptionsName()
        Me.GrDrawingsOptions.Size = New System.Drawing.Size(227, 90)
        Me.GrDrawingsOptions.TabIndex = 5
        Me.GrDrawingsOptions.TabStop = False
        Me.GrDrawingsOptions.Text = Resources.LabelStrings.GrDrawingsOptionsText()
        '
        'OpLayoutsInFolderName
        '
        Me.OpLayoutsInFolderName.AutoSize = True
        Me.OpLayoutsInFolderName.Checked = True
        Me.OpLayoutsInFolderName.Location = New System.Drawing.Point(16, 25)
        Me.OpLayoutsInFolderName.Name = Resources.LabelStrings.OpLayoutsInFolderNameName()
        Me.OpLayoutsInFolderName.Size = New System.Drawing.Size(189, 17)
        Me.OpLayoutsInFolderName.TabIndex = 3
        Me.OpLayoutsInFolderName.TabStop = True
        Me.OpLayoutsInFolderName.Text = Resources.LabelStrings.OpLayoutsInFolderNameText()
        Me.OpLayoutsInFolderName.UseVisualStyleBackColor = True
        '
        'OpLayoutsInDwgName
        '
        Me.OpLayoutsInDwgName.AutoSize = True
        Me.OpLayoutsInDwgName.Location = New System.Drawing.Point(16, 48)
        Me.OpLayoutsInDwgName.Name = Resources.LabelStrings.OpLayoutsInDwgNameName()
        Me.OpLayoutsInDwgName.Size = New System.Drawing.Size(137, 17)
        Me.OpLayoutsInDwgName.TabIndex = 3
        Me.OpLayoutsInDwgName.Text = Resources.LabelStrings.InDrawingNameText()
        Me.OpLayoutsInDwgName.UseVisualStyleBackColor = True
        '
        'GrSheetSetOptions
        '
        Me.GrSheetSetOptions.Controls.Add(Me.OpSheetsInShSet)
        Me.GrSheetSetOptions.Controls.Add(Me.OpSheetsInSubSet)
        Me.GrSheetSetOptions.Controls.Add(Me.OpSheetsInDwgName)
        Me.GrSheetSetOptions.Location = New System.Drawing.Point(16, 67)
        Me.GrSheetSetOptions.Name = Resources.LabelStrings.GrSheetSetOptionsName()
        Me.GrSheetSetOptions.Size = New System.Drawing.Size(186, 90)
        Me.GrSheetSetOptions.TabIndex = 5
        Me.GrSheetSetOptions.TabStop = False
        Me.GrSheetSetOptions.Text = Resources.LabelStrings.GrSheetSetOptionsText()
        '
        'OpSheetsInShSet
        '
        Me.OpSheetsInShSet.AutoSize = True
        Me.OpSheetsInShSet.Checked = True
        Me.OpSheetsInShSet.Location = New System.Drawing.Point(19, 25)
        Me.OpSheetsInShSet.Name = Resources.LabelStrings.OpSheetsInShSetName()
        Me.OpSheetsInShSet.Size = New System.Drawing.Size(134, 17)
        Me.OpSheetsInShSet.TabIndex = 3
        Me.OpSheetsInShSet.TabStop = True
        Me.OpSheetsInShSet.Text = Resources.LabelStrings.OpSheetsInShSetText()
        Me.OpSheetsInShSet.UseVisualStyleBackColor = True
        '
        'OpSheetsInSubSet
        '
        Me.OpSheetsInSubSet.AutoSize = True
        Me.OpSheetsInSubSet.Location = New System.Drawing.Point(19, 48)
        Me.OpSheetsInSubSet.Name = Resources.LabelStrings.OpSheetsInSubSetName()
        Me.OpSheetsInSubSet.Size = New System.Drawing.Size(147, 17)
        Me.OpSheetsInSubSet.TabIndex = 3
        Me.OpSheetsInSubSet.Text = Resources.LabelStrings.OpSheetsInSubSetText()
        Me.OpSheetsInSubSet.UseVisualStyleBackColor = True
        '
        'OpSheetsInDwgName
        '
        Me.OpSheetsInDwgName.AutoSize = True
        Me.OpSheetsInDwgName.Location = New System.Drawing.Point(19, 71)
        Me.OpSheetsInDwgName.Name = Resources.LabelStrings.OpSheetsInDwgNameName()
        Me.OpSheetsInDwgName.Size = New System.Drawing.Size(137, 17)
        Me.OpSheetsInDwgName.TabIndex = 3
        Me.OpSheetsInDwgName.Text = Resources.LabelStrings.InDrawingNameText()
        Me.OpSheetsInDwgName.UseVisualStyleBackColor = True
        '
        'OpCustom
        '
        Me.OpCustom.AutoSize = True
        Me.OpCustom.Location = New System.Drawing.Point(16, 43)
        Me.OpCustom.Name = Resources.LabelStrings.OpCustomName()
        Me.OpCustom.Size = New System.Drawing.Size(278, 17)
        Me.OpCustom.TabIndex = 4
        Me.OpCustom.Text = Resources.LabelStrings.OpCustomText()
        Me.OpCustom.UseVisualStyleBackColor = True
        '
        'OpAllInOne
        '
        Me.OpAllInOne.AutoSize = True
        Me.OpAllInOne.Checked = True
        Me.OpAllInOne.Location = New System.Drawing.Point(16, 19)
        Me.OpAllInOne.Name = Resources.LabelStrings.OpAllInOneName()
        Me.OpAllInOne.Size = New System.Drawing.Size(129, 17)
        Me.OpAllInOne.TabIndex = 1
        Me.OpAllInOne.TabStop = True
        Me.OpAllInOne.Text = Resources.LabelStrings.OpAllInOneText()
        Me.OpAllInOne.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(389, 22)
        Me.Label11.Name = Resources.LabelStrings.Label11Name()
        Me.Label11.Size = New System.Drawing.Size(25, 13)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = Resources.LabelStrings.Label11Text()
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 717)
        Me.Label9.Name = Resources.LabelStrings.Label9Name()
        Me.Label9.Size = New System.Drawing.Size(90, 13)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = Resources.LabelStrings.Label9Text()
        '
        'BtnCloseWithoutSave
        '
        Me.BtnCloseWithoutSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnCloseWithoutSave.FlatAppearance.BorderSize = 0
        Me.BtnCloseWithoutSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnCloseWithoutSave.Image = Global.AddInBridge.Images.TBL_Query
        Me.BtnCloseWithoutSave.Location = New System.Drawing.Point(399, 710)
        Me.BtnCloseWithoutSave.Name = Resources.LabelStrings.BtnCloseWithoutSaveName()
        Me.BtnCloseWithoutSave.Size = New System.Drawing.Size(186, 28)
        Me.BtnCloseWithoutSave.TabIndex = 4
        Me.BtnCloseWithoutSave.Text = Resources.LabelStrings.BtnCloseWithoutSaveText()
        Me.BtnCloseWithoutSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCloseWithoutSave.UseVisualStyleBackColor = True
        Me.BtnCloseWithoutSave.Visible = False
        '
        'CmnuFormula
        '
        Me.CmnuFormula.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripSeparator5, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripSeparator6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8})
        Me.CmnuFormula.Name = Resources.LabelStrings.ContextMenuName()
        Me.CmnuFormula.Size = New System.Drawing.Size(211, 192)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = Resources.LabelStrings.ToolStripMenuItem1Name()
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem1.Text = Resources.LabelStrings.AddSheetSetText()
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = Resources.LabelStrings.ToolStripMenuItem2Name()
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem2.Text = Resources.LabelStrings.AddDwgsText()
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = Resources.LabelStrings.ToolStripMenuItem3Name()
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem3.Text = Resources.LabelStrings.AddFolderText()
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = Resources.LabelStrings.ToolStripMenuItem4Name()
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem4.Text = Resources.LabelStrings.AddDsdText()
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = Resources.LabelStrings.ToolStripSeparator5Name()
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(207, 6)
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = Resources.LabelStrings.ToolStripMenuItem5Name()
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem5.Text = Resources.LabelStrings.AddCurrentText()
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = Resources.LabelStrings.ToolStripMenuItem6Name()
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem6.Text = Resources.LabelStrings.AddAllCurrentDwgsText()
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = Resources.LabelStrings.ToolStripSeparator6Name()
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(207, 6)
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = Resources.LabelStrings.ToolStripMenuItem7Name()
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem7.Text = Resources.LabelStrings.ToolStripMenuItem7Text()
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = Resources.LabelStrings.ToolStripMenuItem8Name()
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(210, 22)
        Me.ToolStripMenuItem8.Text = Resources.LabelStrings.ToolStripMenuItem8Text()
        '
        'frmDSTPublish
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.CancelButton = Me.AbortButton
        Me.ClientSize = New System.Drawing.Size(1234, 749)
        Me.Controls.Add(Me.CmdLoadLisp)
        Me.Controls.Add(Me.BtnCloseWithoutSave)
        Me.Controls.Add(Me.ChPublishInBackground)
        Me.Controls.Add(Me.BtnSaveAs)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.BtnOpen)
        Me.Controls.Add(Me.BtnNew)
        Me.Controls.Add(Me.ActivateButton)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.PreLogButton)
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.AbortButton)
        Me.Controls.Add(Me.PublishButton)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(componentResources.GetObject(Resources.LabelStrings.FormIconKey()), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1250, 718)
        Me.Name = Resources.LabelStrings.FormName()
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = Resources.LabelStrings.FormText()
        Me.TreeContextMenu.ResumeLayout(False)
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.OpenContextMenu.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GrMergePDF.ResumeLayout(False)
        Me.GrMergePDF.PerformLayout()
        Me.GrDrawingsOptions.ResumeLayout(False)
        Me.GrDrawingsOptions.PerformLayout()
        Me.GrSheetSetOptions.ResumeLayout(False)
        Me.GrSheetSetOptions.PerformLayout()
        Me.CmnuFormula.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
