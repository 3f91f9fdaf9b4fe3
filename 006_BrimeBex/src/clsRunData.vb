''' <summary>
''' Holds a set of options as public fields with no behaviour of its own: input paths, page setup
''' and alternate output choices, output naming and folder, and PDF and grouping flags. No field is
''' initialised, so FilesAndFolders stays Nothing until a caller assigns a list.
''' </summary>
Public Class clsRunData
    Public FilesAndFolders As List(Of String)
    Public PageSetupDrawing As String
    Public PageSetup As String
    Public AltPlotter As String
    Public AltPlotStyle As String
    Public AltPaperSize As String
    Public FilenameFormula As String
    Public OutputFolder As String
    Public createSubSetFolder As Boolean
    Public mergePDF As Boolean
    Public op1PDF As Boolean
    Public op1PDFName As String
    Public groupSheetUnderSheetSet As Boolean
    Public groupSheetUnderSubSet As Boolean
    Public groupLayoutUnderFolder As Boolean
    Public TitleBlockName As String
    Public PlotTitleBlocks As Boolean
    Public PreviousLog As String
    Public PlotInBackGround As Boolean
    Public plotStamp As Boolean
    Public lispfilepath As String
    Public treeviewFileList As String
    Public Run As Object
End Class
