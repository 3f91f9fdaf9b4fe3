''' <summary>
''' A publish list read from a .dsd file, an INI-like text file. Each [DWF6Sheet:...] section with a
''' DWG= line becomes a dsdSheet, with the layout from its Layout= line; other sections and keys are
''' ignored. The sheets are grouped by drawing path in the order the file lists them.
''' </summary>
Public Class dsdSet

    Private mPath As String
    Private mDrawings As New Dictionary(Of String, List(Of dsdSheet))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal dsdPath As String)
        Me.mPath = dsdPath

        Dim inSheet As Boolean = False
        Dim dwg As String = ""
        Dim layout As String = ""
        ' The extra empty section name at the end closes the last section.
        For Each rawLine As String In IO.File.ReadAllLines(dsdPath).Concat({"[]"})
            Dim line As String = rawLine.Trim
            If line.StartsWith("[") And line.EndsWith("]") Then
                If inSheet And dwg <> "" Then Me.AddSheet(dwg, layout)
                inSheet = line.StartsWith("[DWF6Sheet:", StringComparison.OrdinalIgnoreCase)
                dwg = ""
                layout = ""
            ElseIf inSheet And line.Contains("=") Then
                Dim key As String = line.Substring(0, line.IndexOf("=")).Trim
                Dim value As String = line.Substring(line.IndexOf("=") + 1).Trim
                If key.Equals("DWG", StringComparison.OrdinalIgnoreCase) Then
                    dwg = value
                ElseIf key.Equals("Layout", StringComparison.OrdinalIgnoreCase) Then
                    layout = value
                End If
            End If
        Next
    End Sub

    ' A rooted DWG path that exists is kept; any other is looked up relative to the .dsd folder;
    ' when that fails too, it is kept as written.
    Private Sub AddSheet(ByVal dwg As String, ByVal layout As String)
        Dim dwgPath As String = SheetSet.FileReference.FoundPath(If(IO.Path.IsPathRooted(dwg), dwg, ""), dwg, Me.mPath)
        If dwgPath = "" Then dwgPath = dwg
        If Not Me.mDrawings.ContainsKey(dwgPath) Then Me.mDrawings.Add(dwgPath, New List(Of dsdSheet))
        Me.mDrawings(dwgPath).Add(New dsdSheet(Me, dwgPath, layout))
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return mPath
        End Get
    End Property

    ''' <summary>
    ''' The file name of the publish list without extension.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(mPath)
        End Get
    End Property

    ''' <summary>
    ''' Drawing path (case-insensitive) to the sheets of that drawing, in file order.
    ''' </summary>
    Public ReadOnly Property Drawings As Dictionary(Of String, List(Of dsdSheet))
        Get
            Return mDrawings
        End Get
    End Property

    ''' <summary>
    ''' Adds the publish list as a node at the top of the tree (as SheetSet.ShowOnTreeView), one child
    ''' per drawing tagged with its list of sheets, and below it one node per sheet tagged with the
    ''' dsdSheet.
    ''' </summary>
    Public Shared Sub ShowOnTreeView(ByVal dsd As dsdSet, ByVal tv As TreeView, ByVal clearNodes As Boolean, Optional ByVal parentNode As TreeNode = Nothing, Optional ByVal expand As Boolean = True)
        If Not tv.ImageList.Images.ContainsKey("Sheet") Then tv.ImageList.Images.Add("Sheet", SheetSet.SheetIcon)

        Dim rootNode As TreeNode = tv.Nodes.Add(dsd.Title)
        rootNode.Tag = dsd
        rootNode.ToolTipText = dsd.Path

        For Each drawing As KeyValuePair(Of String, List(Of dsdSheet)) In dsd.Drawings
            Dim dwgNode As TreeNode = rootNode.Nodes.Add(IO.Path.GetFileName(drawing.Key))
            dwgNode.Tag = drawing.Value
            dwgNode.ToolTipText = drawing.Key
            dwgNode.ImageKey = "Drawing"
            dwgNode.SelectedImageKey = "Drawing"
            For Each sheet As dsdSheet In drawing.Value
                Dim sheetNode As TreeNode = dwgNode.Nodes.Add(sheet.Name)
                sheetNode.Tag = sheet
                sheetNode.ImageKey = "Sheet"
                sheetNode.SelectedImageKey = "Sheet"
            Next
        Next

        If expand Then
            rootNode.ExpandAll()
        Else
            rootNode.Collapse(False)
        End If
    End Sub

End Class
