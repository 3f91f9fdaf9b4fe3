' Models one subset, a folder-like node of a sheet set, built recursively from an AcSmSubset XML
' node. The constructor reads new-sheet settings and core properties, then builds child subsets
' and sheets in document order, each receiving this subset as parent. ReMap and SaveData walk the
' same tree depth-first: new-sheet info first, then nested subsets, then this subset's own sheets.
Imports System.Collections.ObjectModel
Imports System.Xml

Public Class SubSet

    Public Tag As String

    Private mParentSheetSet As SheetSet
    Private mParent As SubSet
    Private xmlNode As XmlNode
    Private mID As String
    Private mSubSets As List(Of SubSet)
    Private mSheets As List(Of Sheet)

    ''' <summary>
    ''' Declared as Object, so Title converts it to String when read.
    ''' </summary>
    Public Name As Object = ""
    Public Description As String = ""
    Public PromptForTemplate As Boolean
    Public DoNotPlot As Boolean
    Public NewSheetCreation As SheetSet.NewSheetInfo
    Public ReadOnly Property Title As String
        Get
            Return Name
        End Get
    End Property
    Public ReadOnly Property SubSets As ReadOnlyCollection(Of SubSet)
        Get
            Return mSubSets.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Pre-order collection: this subset's sheets first, then each child subset's full list in
    ''' order.
    ''' </summary>
    Public Function AllSheets() As List(Of Sheet)
        Dim sheetList As New List(Of Sheet)
        sheetList.AddRange(Me.Sheets)
        For Each childSubSet In Me.SubSets
            sheetList.AddRange(childSubSet.AllSheets)
        Next
        Return sheetList
    End Function
    Public ReadOnly Property Sheets As ReadOnlyCollection(Of Sheet)
        Get
            Return mSheets.AsReadOnly
        End Get
    End Property

    Public ReadOnly Property Handle As String
        Get
            Return mID
        End Get
    End Property

    Friend ReadOnly Property mNode As XmlNode
        Get
            Return xmlNode
        End Get
    End Property

    Public ReadOnly Property Owner() As SheetSet
        Get
            Return Me.mParentSheetSet
        End Get
    End Property

    Public ReadOnly Property Parent() As SubSet
        Get
            Return mParent
        End Get
    End Property

    Friend Sub New(ByVal subnode As XmlNode, ByVal parentsubset As SubSet, ByVal parentSheetset As SheetSet)
        mParentSheetSet = parentSheetset
        mParent = parentsubset
        xmlNode = subnode

        Name = ""
        Description = ""

        mID = xmlNode.Attributes("ID").Value

        ' Only subsets with a parent are registered by handle, so the root is not in the table.
        ' Unlike Sheet, a duplicate ID is not replaced here; the error propagates and construction
        ' stops.
        If Me.mParent IsNot Nothing Then
            Try
                parentSheetset.m_ByHandle.Add(mID, Me)
            Catch ex As Exception
                Throw ex
            End Try
        End If

        ParseNewSheetInfoNode()
        Me.ParseCoreProps()

        mSubSets = New List(Of SubSet)
        Me.mSheets = New List(Of Sheet)
        ' The owner is already set above, so child sheets can reach the owner's handle table
        ' through this subset while being built.
        For Each node As XmlNode In subnode
            If node.Name = "AcSmSheet" Then
                Dim sheet As Sheet
                Try
                    sheet = New Sheet(node, Me)
                Catch ex As Exception
                    Throw ex
                End Try
                Me.mSheets.Add(sheet)
            ElseIf node.Name = "AcSmSubset" Then
                Dim childSubSet As SubSet
                Try
                    childSubSet = New SubSet(node, Me, parentSheetset)
                Catch ex As Exception
                    Throw ex
                End Try
                Me.mSubSets.Add(childSubSet)
            End If
        Next
    End Sub

    Private Sub ParseCoreProps()
        Dim propnodes As XmlNodeList = Me.xmlNode.SelectNodes("AcSmProp")
        For Each node As XmlNode In propnodes
            Select Case node.Attributes("propname").Value
                Case "Name"
                    Name = node.InnerText
                Case "Desc"
                    Description = node.InnerText
                Case "PromptForDwt"
                    ' The text "-1" means true; any other value reads as false.
                    Me.PromptForTemplate = node.InnerText = "-1"
                Case "OverrideSheetPublish"
                    Me.DoNotPlot = node.InnerText = "-1"
            End Select
        Next
    End Sub
    Private Sub ParseNewSheetInfoNode()
        Dim newSheetLayoutNode As XmlNode = SheetSet.SelectSingleNodeWithPropName(Me.xmlNode, "AcSmAcDbLayoutReference", "DefDwtLayout")
        Dim newSheetLocationNode As XmlNode = SheetSet.SelectSingleNodeWithPropName(Me.xmlNode, "AcSmFileReference", "NewSheetLocation")

        Me.NewSheetCreation = New SheetSet.NewSheetInfo(Me.mParentSheetSet, newSheetLayoutNode, newSheetLocationNode)
    End Sub
    ''' <summary>
    ''' Only nodes that already exist are updated, and none are created. OverrideSheetPublish is
    ''' read into DoNotPlot but is not written back here.
    ''' </summary>
    Private Sub SaveCoreProps()
        Dim propnodes As XmlNodeList = Me.xmlNode.SelectNodes("AcSmProp")
        For Each node As XmlNode In propnodes
            Select Case node.Attributes("propname").Value
                Case "Name"
                    node.InnerText = Name
                Case "Desc"
                    node.InnerText = Description
                Case "PromptForDwt"
                    If PromptForTemplate Then
                        node.InnerText = "-1"
                    Else
                        node.InnerText = "0"
                    End If
            End Select
        Next
    End Sub


    Private Sub SaveNewSheetInfoNode()
        Me.NewSheetCreation.Save()

    End Sub
    Friend Sub ReMap(Optional ifnotfound As Boolean = False, Optional originalText As String = Nothing, Optional replacementText As String = Nothing)
        If Me.Owner.logger IsNot Nothing Then
            ' The root subset logs no title line; nested subsets are each announced before their
            ' entries.
            If Me.mParent IsNot Nothing Then
                Me.Owner.logger.Add("*Subset: " + Me.Title)
            End If
            Me.Owner.logger.Add("*NewSheetCreation:")
        End If

        Me.NewSheetCreation.ReMap(ifnotfound, originalText, replacementText)

        ' Nested subsets are remapped before this subset's own sheets, so log entries follow that
        ' order.
        For Each childSubSet In Me.mSubSets
            childSubSet.ReMap(ifnotfound, originalText, replacementText)
        Next
        For Each sheet In Me.mSheets
            sheet.ReMap(ifnotfound, originalText, replacementText)
        Next

    End Sub
    ''' <summary>
    ''' Recursively writes the whole tree into the existing XML nodes.
    ''' </summary>
    Friend Sub SaveData()
        Me.SaveNewSheetInfoNode()

        Me.SaveCoreProps()

        For Each childSubSet In Me.mSubSets
            childSubSet.SaveData()
        Next
        For Each sheet In Me.mSheets
            sheet.SaveData()
        Next
    End Sub
End Class
