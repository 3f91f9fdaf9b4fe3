' Holds one sheet of a sheet set as plain fields parsed from its AcSmSheet XML node. The
' constructor registers the sheet by ID in the owning SheetSet's handle table and then parses core
' properties, the layout reference and custom properties. ReMap rewrites or re-resolves the
' drawing file path, and SaveData pushes every field back into the same XML node. The owner is
' reached through the parent subset, so a sheet always needs a parent.
Imports System.Xml
Imports System.Xml.XPath

Public Class Sheet

    Public Tag As String
    Public XTagObject As Object

    Private mParentSubSet As SubSet
    Private mxmlNode As XmlNode
    Private mID As String

    Public Title As String = ""
    Public Description As String
    Public Number As String
    Public Revision As String
    Public RevisionDate As String
    Public Purpose As String
    Public Category As String
    Public DoNotPlot As Boolean
    Public LayoutName As String
    Public FilePath As String
    Public LayoutHandle As String
    Public FilePath_Relative As String
    Public FilePath_UNC As String
    Public FoundLayoutName As String
    Public SheetCustomProps As Dictionary(Of String, CustomProp)

    Friend ReadOnly Property mNode As XmlNode
        Get
            Return Me.mxmlNode
        End Get
    End Property

    Public ReadOnly Property Handle As String
        Get
            Return mID
        End Get
    End Property

    Public ReadOnly Property Owner() As SheetSet
        Get
            Return Me.mParentSubSet.Owner
        End Get
    End Property

    Public ReadOnly Property Parent() As SubSet
        Get
            Return Me.mParentSubSet
        End Get
    End Property

    Friend Sub New(ByVal xmlNode As XmlNode, ByVal parentsubset As SubSet)
        Me.mParentSubSet = parentsubset
        Me.mxmlNode = xmlNode

        ' A duplicate ID makes the handle-table Add throw; the sheet then gets a new "g"-prefixed
        ' GUID ID, written into the XML too so the saved file matches the table.
        mID = Me.mxmlNode.Attributes("ID").Value
        Try
            Me.Owner.m_ByHandle.Add(mID, Me)
        Catch ex As Exception
            mID = "g" + Guid.NewGuid.ToString
            Me.mxmlNode.Attributes("ID").Value = mID
            Me.Owner.m_ByHandle.Add(mID, Me)

        End Try

        Me.ParseCoreProps()
    End Sub
    Private Sub ParseCoreProps()
        Dim propnodes As XmlNodeList = Me.mxmlNode.SelectNodes("AcSmProp")
        For Each node As XmlNode In propnodes
            Select Case node.Attributes("propname").Value
                Case "Title"
                    Me.Title = node.InnerText
                Case "Desc"
                    Me.Description = node.InnerText
                Case "Number"
                    Me.Number = node.InnerText
                Case "Category"
                    Me.Category = node.InnerText
                Case "DoNotPlot"
                    ' The stored flag is the text "-1" for true; any other text, such as "0",
                    ' reads as false.
                    Me.DoNotPlot = (node.InnerText = "-1")
                Case "IssuePurpose"
                    Me.Purpose = node.InnerText
                Case "RevisionNumber"
                    Me.Revision = node.InnerText
                Case "RevisionDate"
                    Me.RevisionDate = node.InnerText
            End Select
        Next

        Dim layoutRefNode As XmlNode = SheetSet.SelectSingleNodeWithPropName(Me.mxmlNode, "AcSmAcDbLayoutReference", "Layout")

        ' The False/True argument differs between this parse and the write in SaveData, which
        ' passes True on the same layout node.
        Dim layoutRef As New SheetSet.FileReference(Me.Owner, layoutRefNode, False)
        Me.LayoutName = layoutRef.Name
        Me.LayoutHandle = layoutRef.Handle
        Me.FilePath = layoutRef.FilePath
        Me.FilePath_Relative = layoutRef.FilePath_Relative
        Me.FilePath_UNC = layoutRef.FilePath_UNC
        ' The hidden-property dictionary is not requested here, so only visible custom properties
        ' are kept and later rewritten; hidden ones stay in the XML untouched.
        Me.SheetCustomProps = CustomProp.FromNode(Me.mxmlNode)
    End Sub

    ''' <summary>
    ''' Resolves the drawing from the saved absolute and relative paths against the sheet set's
    ''' folder; when nothing is found, the flag picks between the saved absolute path and "".
    ''' </summary>
    Public Function FoundFilePath(Optional ifnotfoundusesavedvalue As Boolean = True) As String
        If Me.FilePath = "" And Me.FilePath_Relative = "" Then Return ""

        Dim foundpath As String = SheetSet.FileReference.FoundPath(Me.FilePath, Me.FilePath_Relative, Me.Owner.Path)

        If foundpath = "" And ifnotfoundusesavedvalue Then
            Return Me.FilePath
        Else
            Return foundpath
        End If
    End Function
    Friend Sub ReMap(Optional ifnotfound As Boolean = False, Optional originalText As String = Nothing, Optional replacementText As String = Nothing)
        ' In Visual Basic, Nothing compares equal to "", so this branch runs only for real
        ' replacement text; otherwise the path is searched for on disk instead.
        If originalText <> "" Then
            If Me.FilePath_Relative <> "" Then
                If Me.Owner.logger IsNot Nothing Then Me.Owner.logger.Add(Me.FilePath_Relative)
                Me.FilePath_Relative = Me.FilePath_Relative.Replace(originalText, replacementText)
                If Me.Owner.logger IsNot Nothing Then Me.Owner.logger.Add(Me.FilePath_Relative)
            End If
            If Me.FilePath <> "" Then
                If Me.Owner.logger IsNot Nothing Then Me.Owner.logger.Add(Me.FilePath)
                Me.FilePath = Me.FilePath.Replace(originalText, replacementText)
                If Me.Owner.logger IsNot Nothing Then Me.Owner.logger.Add(Me.FilePath)
            Else
                ' With no absolute path, the found candidate is only logged, not assigned.
                Dim possiblepath As String = Me.FoundFilePath(False)
                If possiblepath <> "" Then
                    If Me.Owner.logger IsNot Nothing Then
                        Me.Owner.logger.Add(Me.FilePath)
                        Me.Owner.logger.Add(possiblepath)
                    End If
                End If
            End If

        Else

            Dim possiblepath As String = Me.FoundFilePath(False)
            If Me.Owner.logger IsNot Nothing Then Me.Owner.logger.Add("*Sheet: " + Me.Title)

            If possiblepath <> "" Then
                If Me.Owner.logger IsNot Nothing Then
                    Me.Owner.logger.Add(Me.FilePath)
                    Me.Owner.logger.Add(possiblepath)
                End If
                ' The old and new paths are passed to MapFile only when ifnotfound is set;
                ' FilePath itself is updated whenever a file was found.
                If ifnotfound Then MapFile(Me.FilePath, possiblepath)

                Me.FilePath = possiblepath
            Else
                If Me.Owner.logger IsNot Nothing Then
                    Me.Owner.logger.Add(Me.FilePath + vbCrLf + vbCrLf + Me.FilePath_Relative + vbCrLf)
                    Me.Owner.logger.Add("")
                End If
            End If

        End If
    End Sub

    Friend Sub SaveData()


        'Save Core Props
        '---------------
        Dim propnodes As XmlNodeList = Me.mxmlNode.SelectNodes("AcSmProp")
        Dim nodeindex As Integer = 0
        ' Assumes the sheet node has at least one AcSmProp; it serves as the template for any
        ' missing core property.
        Dim templatenode As XmlNode = propnodes(0)

        ' Both arrays are parallel: index 4 of each is DoNotPlot, stored as "-1" or "0". nodeindex
        ' always equals x.
        Dim corevaluestemp() As String = {Me.Title, Me.Description, Me.Number, Me.Category, IIf(Me.DoNotPlot, "-1", "0"), Me.Purpose, Me.Revision, Me.RevisionDate}
        Dim namestemp() As String = {"Title", "Desc", "Number", "Category", "DoNotPlot", "IssuePurpose", "RevisionNumber", "RevisionDate"}

        For x As Integer = 0 To namestemp.Length - 1
            Dim name As String = namestemp(x)

            Dim coreprop_value As String = corevaluestemp(nodeindex)
            ' A field left as Nothing equals "" in VB, so this turns Nothing into an empty string
            ' before it is written.
            If coreprop_value = "" Then coreprop_value = ""

            Dim PropNode_Found As Boolean = False
            For Each propnode As XmlNode In propnodes
                If propnode.Attributes("propname").Value = name Then
                    PropNode_Found = True
                    propnode.InnerText = coreprop_value
                End If
            Next

            If Not PropNode_Found Then
                Dim newnode As XmlNode = templatenode.Clone
                newnode.Attributes("propname").Value = name
                newnode.InnerText = coreprop_value
                ' Each missing property goes directly after the template, so later ones end up
                ' before earlier ones: if Category and RevisionDate are missing, the order becomes
                ' template, RevisionDate, Category.
                Me.mxmlNode.InsertAfter(newnode, templatenode)
            End If

            nodeindex += 1

        Next
        '---------------


        Dim layoutRefNode As XmlNode = SheetSet.SelectSingleNodeWithPropName(Me.mxmlNode, "AcSmAcDbLayoutReference", "Layout")

        Dim layoutRef As New SheetSet.FileReference(Me.Owner, layoutRefNode, True) With {.Name = Me.LayoutName, .Handle = LayoutHandle, .FilePath = Me.FilePath, .FilePath_Relative = Me.FilePath_Relative, .FilePath_UNC = Me.FilePath_UNC}
        layoutRef.Save()

        ' Custom properties reuse their own existing nodes instead of cloning new ones.
        For Each cv As CustomProp In Me.SheetCustomProps.Values
            'Lets do it with setting the existing node, so no clone
            cv.SetCustomData()
        Next

    End Sub

    ''' <summary>
    ''' Walks up the parent chain, prepending each subset name. Example: Root &gt; A &gt; B gives
    ''' "A\B" on Windows, or "Root\A\B" with the flag set.
    ''' </summary>
    Public Function SubSetPath(Optional includeSheetSetName As Boolean = False) As String
        Dim ancestor As SubSet = Me.Parent
        Dim resultPath As String = ""
        Do While ancestor IsNot Nothing
            If ancestor Is Me.Owner.Root And includeSheetSetName = False Then Exit Do
            If resultPath = "" Then
                resultPath = ancestor.Name
            Else
                resultPath = ancestor.Name + IO.Path.DirectorySeparatorChar + resultPath
            End If
            ancestor = ancestor.Parent
        Loop
        Return resultPath
    End Function

End Class
