''' <summary>
''' A sheet set read from a .dst file holding the sheet set as XML. The AcSmSheetSet element is the
''' root subset; its AcSmProp children give the name and project data, its AcSmCustomPropertyBag the
''' custom properties, and its AcSmPublishOptions the default output folder.
''' </summary>
Public Class SheetSet

    ''' <summary>
    ''' Title of the message boxes shown while reading. Activate replaces it with the product name.
    ''' </summary>
    Public Shared restapistr As String = "Sheet Set"
    ' Old path to new path, filled by MapFile and read by FoundPath as the last resort.
    Private Shared mFileMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared mSheetIcon As Image

    Private mPath As String
    Private mRoot As SubSet

    ''' <summary>
    ''' Every subset (the root excepted) and sheet by its ID, in document order. Subsets and sheets
    ''' register themselves while they are built.
    ''' </summary>
    Friend m_ByHandle As New Dictionary(Of String, Object)
    ''' <summary>
    ''' When set, remapping writes the old and new paths here.
    ''' </summary>
    Public logger As List(Of String)

    Public ProjectNumber As String = ""
    Public ProjectName As String = ""
    Public ProjectPhase As String = ""
    Public ProjectMilestone As String = ""
    Public OutputFolderPath As String = ""
    Public SheetSetCustomProps As Dictionary(Of String, CustomProp)

    ''' <summary>
    ''' A non-empty product name becomes the message box title. Nothing is gated by the key.
    ''' </summary>
    Public Shared Sub Activate(ByVal key As String, ByVal productName As String)
        If productName <> "" Then restapistr = productName
    End Sub

    Public Sub New(ByVal dstPath As String)
        Me.mPath = dstPath
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(dstPath)

        ' The AcSmSheetSet element may be the document element or sit below a wrapper such as
        ' AcSmDatabase.
        Dim setNode As XmlNode = xmlDoc.SelectSingleNode("//AcSmSheetSet")
        If setNode Is Nothing Then Throw New XmlException("No AcSmSheetSet element in " + dstPath)

        Me.ParseCoreProps(setNode)
        Me.SheetSetCustomProps = CustomProp.FromNode(setNode)
        Me.mRoot = New SubSet(setNode, Nothing, Me)
    End Sub

    Private Sub ParseCoreProps(ByVal setNode As XmlNode)
        For Each node As XmlNode In setNode.SelectNodes("AcSmProp")
            Select Case node.Attributes("propname").Value
                Case "ProjectNumber"
                    Me.ProjectNumber = node.InnerText
                Case "ProjectName"
                    Me.ProjectName = node.InnerText
                Case "ProjectPhase"
                    Me.ProjectPhase = node.InnerText
                Case "ProjectMilestone"
                    Me.ProjectMilestone = node.InnerText
            End Select
        Next

        ' The output folder is a file reference: an existing folder is taken as found, otherwise the
        ' relative path resolved against the sheet set folder, otherwise the saved absolute path.
        Dim publishNode As XmlNode = setNode.SelectSingleNode("AcSmPublishOptions")
        If publishNode IsNot Nothing Then
            Dim outNode As XmlNode = SelectSingleNodeWithPropName(publishNode, "AcSmFileReference", "DefaultOutputdir")
            Dim outRef As New FileReference(Me, outNode, False)
            Me.OutputFolderPath = FileReference.FoundPath(outRef.FilePath, outRef.FilePath_Relative, Me.mPath, outRef.FilePath_UNC)
            If Me.OutputFolderPath = "" And outRef.FilePath_Relative <> "" Then Me.OutputFolderPath = ResolveRelative(outRef.FilePath_Relative, Me.mPath)
            If Me.OutputFolderPath = "" Then Me.OutputFolderPath = outRef.FilePath
        End If
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return mPath
        End Get
    End Property

    ''' <summary>
    ''' The root subset, built from the AcSmSheetSet element itself.
    ''' </summary>
    Public ReadOnly Property Root As SubSet
        Get
            Return mRoot
        End Get
    End Property

    ''' <summary>
    ''' The Name property of the sheet set, or the file name without extension when it is empty.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Dim rootName As String = CStr(mRoot.Name)
            If rootName = "" Then Return IO.Path.GetFileNameWithoutExtension(mPath)
            Return rootName
        End Get
    End Property

    ''' <summary>
    ''' A new dictionary on every call with the subsets and sheets by ID, in document order.
    ''' </summary>
    Public ReadOnly Property AllItems As Dictionary(Of String, Object)
        Get
            Return New Dictionary(Of String, Object)(m_ByHandle)
        End Get
    End Property

    Public ReadOnly Property SheetsCount As Integer
        Get
            Return mRoot.AllSheets.Count
        End Get
    End Property

    ''' <summary>
    ''' The first direct child named elementName whose propname attribute equals propName, or
    ''' Nothing.
    ''' </summary>
    Friend Shared Function SelectSingleNodeWithPropName(ByVal node As XmlNode, ByVal elementName As String, ByVal propName As String) As XmlNode
        For Each child As XmlNode In node.SelectNodes(elementName)
            If child.Attributes("propname") IsNot Nothing AndAlso child.Attributes("propname").Value = propName Then Return child
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Remembers that oldPath now lives at newPath, so later lookups of oldPath that find nothing
    ''' else return newPath.
    ''' </summary>
    Friend Shared Sub MapFile(ByVal oldPath As String, ByVal newPath As String)
        If oldPath = "" Or newPath = "" Then Exit Sub
        mFileMap(oldPath) = newPath
    End Sub

    ' Backslashes and slashes both count as separators, so Windows relative paths resolve on
    ' other platforms too.
    Private Shared Function ResolveRelative(ByVal relativePath As String, ByVal sheetSetPath As String) As String
        Dim rel As String = relativePath.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
        Try
            Return IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(sheetSetPath)), rel))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function PathExists(ByVal path As String) As Boolean
        Return path <> "" AndAlso (IO.File.Exists(path) OrElse IO.Directory.Exists(path))
    End Function

    ''' <summary>
    ''' Depth-first search of the nodes and their children for the node whose Tag is obj.
    ''' </summary>
    Public Shared Function GetNodeFromObject(ByVal obj As Object, ByVal nodes As TreeNodeCollection) As TreeNode
        If obj Is Nothing Then Return Nothing
        For Each nod As TreeNode In nodes
            If nod.Tag Is obj Then Return nod
            Dim found As TreeNode = GetNodeFromObject(obj, nod.Nodes)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds the sheet set as a node at the top of the tree (the callers pass clearNodes False and no
    ''' parentNode); below each subset come its sheets and then its child subsets, in the order of
    ''' SubSet.AllSheets. Each node's Tag is the SheetSet, SubSet or Sheet it shows, and a sheet's
    ''' tooltip is its found file path.
    ''' </summary>
    Public Shared Sub ShowOnTreeView(ByVal sheetset As SheetSet, ByVal tv As TreeView, ByVal clearNodes As Boolean, Optional ByVal parentNode As TreeNode = Nothing, Optional ByVal expand As Boolean = True)
        If Not tv.ImageList.Images.ContainsKey("Sheet") Then tv.ImageList.Images.Add("Sheet", SheetIcon)

        Dim rootNode As TreeNode = tv.Nodes.Add(sheetset.Name)
        rootNode.Tag = sheetset
        rootNode.ToolTipText = sheetset.Path
        rootNode.ImageKey = "SubSet"
        rootNode.SelectedImageKey = "SubSet"
        AddSubSetNodes(sheetset.Root, rootNode)

        If expand Then
            rootNode.ExpandAll()
        Else
            rootNode.Collapse(False)
        End If
    End Sub

    Private Shared Sub AddSubSetNodes(ByVal subset As SubSet, ByVal parentNode As TreeNode)
        For Each sheet As Sheet In subset.Sheets
            Dim sheetNode As TreeNode = parentNode.Nodes.Add(sheet.Title)
            sheetNode.Tag = sheet
            sheetNode.ToolTipText = sheet.FoundFilePath(True)
            sheetNode.ImageKey = "Sheet"
            sheetNode.SelectedImageKey = "Sheet"
        Next
        For Each childSubSet As SubSet In subset.SubSets
            Dim subNode As TreeNode = parentNode.Nodes.Add(CStr(childSubSet.Name))
            subNode.Tag = childSubSet
            subNode.ImageKey = "SubSet"
            subNode.SelectedImageKey = "SubSet"
            AddSubSetNodes(childSubSet, subNode)
        Next
    End Sub

    ''' <summary>
    ''' A 16 by 16 picture of a sheet with text lines and a title block, drawn once.
    ''' </summary>
    Public Shared ReadOnly Property SheetIcon As Image
        Get
            If mSheetIcon Is Nothing Then
                Dim bmp As New Bitmap(16, 16)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Transparent)
                    g.FillRectangle(Brushes.White, 2, 1, 11, 14)
                    g.DrawRectangle(Pens.DimGray, 2, 1, 11, 14)
                    For y As Integer = 4 To 10 Step 3
                        g.DrawLine(Pens.SteelBlue, 4, y, 11, y)
                    Next
                    g.FillRectangle(Brushes.SteelBlue, 8, 12, 5, 3)
                End Using
                mSheetIcon = bmp
            End If
            Return mSheetIcon
        End Get
    End Property

    ''' <summary>
    ''' A layout or file reference element (AcSmAcDbLayoutReference, AcSmFileReference) with its
    ''' AcSmProp children Name, AcDbHandle, FileName, Relative_FileName and UNC_FileName.
    ''' </summary>
    Friend Class FileReference

        Public Name As String = ""
        Public Handle As String = ""
        Public FilePath As String = ""
        Public FilePath_Relative As String = ""
        Public FilePath_UNC As String = ""

        Private mOwner As SheetSet
        Private mxmlNode As XmlNode

        ''' <summary>
        ''' A Nothing node gives empty fields. With forSave the node is not read, because the
        ''' caller sets the fields before Save.
        ''' </summary>
        Friend Sub New(ByVal owner As SheetSet, ByVal xmlNode As XmlNode, ByVal forSave As Boolean)
            Me.mOwner = owner
            Me.mxmlNode = xmlNode
            If xmlNode Is Nothing Or forSave Then Exit Sub

            For Each node As XmlNode In xmlNode.SelectNodes("AcSmProp")
                Select Case node.Attributes("propname").Value
                    Case "Name"
                        Me.Name = node.InnerText
                    Case "AcDbHandle"
                        Me.Handle = node.InnerText
                    Case "FileName"
                        Me.FilePath = node.InnerText
                    Case "Relative_FileName"
                        Me.FilePath_Relative = node.InnerText
                    Case "UNC_FileName"
                        Me.FilePath_UNC = node.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the fields into the existing AcSmProp nodes; a missing one is added only when
        ''' its value is not empty. Without a node there is nothing to write.
        ''' </summary>
        Friend Sub Save()
            If Me.mxmlNode Is Nothing Then Exit Sub
            Dim names() As String = {"Name", "AcDbHandle", "FileName", "Relative_FileName", "UNC_FileName"}
            Dim values() As String = {Me.Name, Me.Handle, Me.FilePath, Me.FilePath_Relative, Me.FilePath_UNC}

            For x As Integer = 0 To names.Length - 1
                Dim value As String = values(x)
                Dim propNode As XmlNode = SelectSingleNodeWithPropName(Me.mxmlNode, "AcSmProp", names(x))
                If propNode Is Nothing Then
                    If value = "" Then Continue For
                    propNode = Me.mxmlNode.OwnerDocument.CreateElement("AcSmProp")
                    Dim nameAttr As XmlAttribute = Me.mxmlNode.OwnerDocument.CreateAttribute("propname")
                    nameAttr.Value = names(x)
                    propNode.Attributes.Append(nameAttr)
                    Dim vtAttr As XmlAttribute = Me.mxmlNode.OwnerDocument.CreateAttribute("vt")
                    vtAttr.Value = "8"
                    propNode.Attributes.Append(vtAttr)
                    Me.mxmlNode.AppendChild(propNode)
                End If
                If propNode.InnerText <> value And Me.mOwner.logger IsNot Nothing Then Me.mOwner.logger.Add(names(x) + ": " + value)
                propNode.InnerText = value
            Next
        End Sub

        ''' <summary>
        ''' The absolute path if it exists, else the relative path resolved against the folder of
        ''' the sheet set file, else the UNC path, else a path that MapFile recorded for the
        ''' absolute path; "" when none exists. Folders count as well as files.
        ''' </summary>
        Friend Shared Function FoundPath(ByVal absolutePath As String, ByVal relativePath As String, ByVal sheetSetPath As String, Optional ByVal uncPath As String = "") As String
            If PathExists(absolutePath) Then Return absolutePath
            If relativePath <> "" And sheetSetPath <> "" Then
                Dim resolved As String = ResolveRelative(relativePath, sheetSetPath)
                If PathExists(resolved) Then Return resolved
            End If
            If PathExists(uncPath) Then Return uncPath
            Dim mapped As String = Nothing
            If absolutePath <> "" AndAlso mFileMap.TryGetValue(absolutePath, mapped) AndAlso PathExists(mapped) Then Return mapped
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Where new sheets of a subset come from: the template layout (DefDwtLayout) and the folder
    ''' for the new drawings (NewSheetLocation).
    ''' </summary>
    Public Class NewSheetInfo

        Private mOwner As SheetSet
        Private mTemplate As FileReference
        Private mLocation As FileReference

        Friend Sub New(ByVal owner As SheetSet, ByVal layoutNode As XmlNode, ByVal locationNode As XmlNode)
            Me.mOwner = owner
            Me.mTemplate = New FileReference(owner, layoutNode, False)
            Me.mLocation = New FileReference(owner, locationNode, False)
        End Sub

        ''' <summary>
        ''' Same rules as Sheet.ReMap, applied to the template and then to the location.
        ''' </summary>
        Friend Sub ReMap(Optional ifnotfound As Boolean = False, Optional originalText As String = Nothing, Optional replacementText As String = Nothing)
            For Each ref As FileReference In {Me.mTemplate, Me.mLocation}
                If ref.FilePath = "" And ref.FilePath_Relative = "" Then Continue For
                If originalText <> "" Then
                    Me.Log(ref.FilePath_Relative)
                    ref.FilePath_Relative = ref.FilePath_Relative.Replace(originalText, replacementText)
                    Me.Log(ref.FilePath_Relative)
                    Me.Log(ref.FilePath)
                    ref.FilePath = ref.FilePath.Replace(originalText, replacementText)
                    Me.Log(ref.FilePath)
                Else
                    Dim possiblepath As String = FileReference.FoundPath(ref.FilePath, ref.FilePath_Relative, Me.mOwner.Path, ref.FilePath_UNC)
                    Me.Log(ref.FilePath)
                    If possiblepath <> "" Then
                        Me.Log(possiblepath)
                        If ifnotfound Then MapFile(ref.FilePath, possiblepath)
                        ref.FilePath = possiblepath
                    Else
                        Me.Log(ref.FilePath_Relative)
                    End If
                End If
            Next
        End Sub

        Private Sub Log(ByVal text As String)
            If Me.mOwner.logger IsNot Nothing Then Me.mOwner.logger.Add(text)
        End Sub

        Friend Sub Save()
            Me.mTemplate.Save()
            Me.mLocation.Save()
        End Sub
    End Class

End Class
