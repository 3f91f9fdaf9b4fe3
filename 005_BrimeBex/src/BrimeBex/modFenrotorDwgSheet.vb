Namespace BrimeBex
''' <summary>
''' Field names of the file name formula, and the marks and texts that go with them. Field names
''' are written between BracketOpeningField and BracketClosingField in a formula; a name that
''' itself starts and ends with the brackets is a header row of the properties list.
''' </summary>
Public Module modFenrotorDwgSheet
    Public Const EmptyString As String = ""
    Public Const BracketOpeningField As String = "{"
    Public Const BracketClosingField As String = "}"

    Public Const CurDrwFileNameField As String = "Drawing File Name"
    Public Const CurDrwFilePathField As String = "Drawing File Path"
    Public Const CurDrwNameField As String = "Drawing Name"
    Public Const CurDrwPathField As String = "Drawing Path"
    Public Const DwgFolderNameField As String = "Drawing Folder Name"
    Public Const PDFPathField As String = "PDF Path"
    Public Const PDFFileNameField As String = "PDF File Name"
    ''' <summary>Also the object type of the drawing tree when layouts are listed.</summary>
    Public Const LayoutNameField As String = "LAYOUT"
    Public Const SheetSetNameField As String = "Sheet Set Name"
    Public Const SheetSetPathField As String = "Sheet Set Path"
    Public Const SheetTitleField As String = "Sheet Title"
    Public Const SheetNumberField As String = "Sheet Number"
    Public Const SheetDescriptionField As String = "Sheet Description"
    Public Const CurrentRevisionField As String = "Revision"
    Public Const CurrentRevisionDateField As String = "Revision Date"
    Public Const SheetPurposeField As String = "Purpose"
    Public Const SheetCategoryField As String = "Category"

    Public Const SheetCustomPropsHeaderField As String = "{Sheet Custom Properties}"
    Public Const SheetSetCustomPropsHeaderField As String = "{Sheet Set Custom Properties}"
    Public Const AttributesHeaderField As String = "{Title Block Attributes}"
    Public Const LibraryItemsField As String = "{Dates}"
    ''' <summary>Takes the sheet set name or the drawing folder name in a formula.</summary>
    Public Const PDFFileNameVariablePlaceHolder As String = "{PDF FILE NAME}"

    Public Const CurDrwNameFieldSeparator As String = " - "
    Public Const SavedExcludedDrawingsDelimeter As String = vbLf
    Public Const CollapseSearchText As String = "  "
    Public Const CollapseReplaceText As String = " "
    Public Const FirstReplacedText As String = "/"
    Public Const SecondReplacedText As String = "\"
    Public Const ReplacementText As String = "-"

    ''' <summary>Title block objects are named layout, separator, block name.</summary>
    Public Const TitleBlockNameSeparator As String = " | "
    Public Const DebugSign As String = "|"
    Public Const _tbName As String = "TITLEBLOCK"
    Public Const LayoutTagOpening As String = "["
    Public Const LayoutTagClosing As String = "]"
    Public Const BrefTitleblockDynamicBlock As String = "TITLEBLOCK"
    Public Const BrefTitleblockDynamicBlockKey As String = "None"
    Public Const BrefTitleblockKey As String = "Sheet"

    Public Const PDFSettingsSourceChanged As String = "Looking for the title blocks..."
    Public Const PDFSettingsNoName As String = "Type the block name of the title block."
    Public Const PDFSettingsFromSSName As String = "Looking for the title blocks in the drawings..."
    Public Const PDFSettingsFromSheets As String = "Looking for the title blocks of the sheets..."
    Public Const ProjectFieldSelectedFieldsParam As String = " title block(s) found."
    Public Const ProjectFieldLoadedFieldsParam As String = " item(s) with the title block."
End Module
End Namespace
