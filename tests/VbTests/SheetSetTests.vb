''' <summary>
''' Reads the sample sheet set and publish list under tests/data/sheetset.
''' </summary>
Public Class SheetSetTests

    <Fact>
    Public Sub ReadsNestedSubsetsSheetsAndCustomProperties()
        Dim ss As New AutoCAD_SheetSet.SheetSet(DataPath("sheetset/Sample.dst"))

        Assert.Equal("Sample Project", ss.Name)
        Assert.Equal("P-1042", ss.ProjectNumber)
        Assert.Equal(4, ss.SheetsCount)
        Dim plans As AutoCAD_SheetSet.SubSet = ss.Root.SubSets(0).SubSets(0)
        Assert.Equal("Plans", plans.Title)
        Assert.Equal({"A-201", "A-202"}, plans.Sheets.Select(Function(s) s.Number).ToArray())
        ' AllItems holds six entries against four sheets, so it counts more than sheets alone.
        Assert.Equal(6, ss.AllItems.Count)

        Assert.Equal("ACME Ltd", ss.SheetSetCustomProps("Client").propValue)
        Assert.False(ss.SheetSetCustomProps.ContainsKey("InternalCode"))
        Assert.Equal("JS", ss.Root.SubSets(0).Sheets(0).SheetCustomProps("Drawn By").propValue)
    End Sub

    <Fact>
    Public Sub FindsSheetByRelativePathWhenAbsolutePathIsGone()
        Dim ss As New AutoCAD_SheetSet.SheetSet(DataPath("sheetset/Sample.dst"))
        Dim sheet As AutoCAD_SheetSet.Sheet = ss.Root.AllSheets.First(Function(s) s.Number = "A-201")

        ' The stored absolute path of A-201 does not exist here. FoundFilePath(False) falls back
        ' to the sheet's path next to the .dst and returns it in full form, hence GetFullPath on
        ' the expected side.
        Assert.False(IO.File.Exists(sheet.FilePath))
        Assert.Equal(IO.Path.GetFullPath(DataPath("sheetset/Sheets/A-201.dwg")), sheet.FoundFilePath(False))
        Assert.Equal("A-201", sheet.LayoutName)
    End Sub

    <Fact>
    Public Sub ReadsPublishListOfTwoDrawings()
        Dim dsd As New AutoCAD_SheetSet.dsdSet(DataPath("sheetset/Sample.dsd"))

        Assert.Equal("Sample", dsd.Title)
        Assert.Equal(2, dsd.Drawings.Count)
        ' Drawings are keyed per drawing. ElementAt(1) takes the second in the dictionary's order,
        ' which holds A-101's two sheets, each pointing back to the dsdSet as Parent.
        Dim a101 As List(Of AutoCAD_SheetSet.dsdSheet) = dsd.Drawings.Values.ElementAt(1)
        Assert.Equal({"A-101", "Details"}, a101.Select(Function(s) s.Name).ToArray())
        Assert.Equal("A-101.dwg", a101(0).DrawingName)
        Assert.True(IO.File.Exists(a101(0).Path))
        Assert.Same(dsd, a101(1).Parent)
    End Sub

End Class
