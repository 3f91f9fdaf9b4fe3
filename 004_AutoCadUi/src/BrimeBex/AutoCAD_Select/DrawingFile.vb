' Lists the named objects of one kind (layouts, blocks, xrefs or layers) in a drawing file and
' splits them into visible and hidden lists by a name wildcard. The constructor or
' OpenAndFindObjects reaches OpenAndFindObjects_CallFromFolder, which copies from a shared cache,
' reads the drawing through a hidden database and transaction, or lets GetCustomDrawingObjects
' handlers fill the list for other type names. The type name and wildcard come from the parent
' folder when one is set, otherwise from the file's own fields. UpdateHiddenObjects re-splits the
' lists whenever the wildcard changes. DrawingObject holds one name, its owning file and a tab
' order used to sort layouts.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace BrimeBex.AutoCAD_Select
Public Class DrawingFile
    Public Shared Event DrawingDataIsGoingToClose(ByVal mDwg As AcadDrawing)
    Public Shared Event GetCustomDrawingObjects(ByVal DwgFile As DrawingFile, ByRef DwgObjs As List(Of DrawingObject), ByRef DwgError As String)
    ''' <summary>
    ''' Cache shared by every instance, keyed as upper-cased type name, "|" and path; each value is
    ''' a parentless copy holding the objects found on the first read.
    ''' </summary>
    Shared SavedDrawingFiles As New Dictionary(Of String, DrawingFile)
    Public Tag As String

    Public Shared Sub ClearSavedDrawingFiles()
        SavedDrawingFiles.Clear()
    End Sub

    ''' <summary>
    ''' Removes the entries for this path under every type name; keys are gathered first because
    ''' removing while enumerating Keys would throw. The path match is exact and case-sensitive.
    ''' </summary>
    Public Shared Sub ClearSavedDrawingFiles(ByVal dwgpath As String)
        Dim templist As New List(Of String)
        For Each k In SavedDrawingFiles.Keys
            If SavedDrawingFiles(k).Path = dwgpath Then templist.Add(k)
        Next
        For Each t In templist
            SavedDrawingFiles.Remove(t)
        Next
    End Sub
    Public Event WildCardChanged()
    Public Event OpenDrawingsDone(ByVal cancelled As Boolean, ByVal dwgs As List(Of DrawingFile))
    'Objects
    Private _dwgFullPath As String, _dwgObjects As List(Of DrawingObject), _DwgObjectsHidden As List(Of DrawingObject), _DwgParent As DrawingFolder
    Private _DwgError As String
    Public XTagObject As Object
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _DwgError
        End Get
    End Property
    Public ReadOnly Property Parent() As DrawingFolder
        Get
            Return _DwgParent
        End Get
    End Property

    ''' <summary>
    ''' Climbs Parent links until it reaches a folder with no parent; Nothing when the file has no
    ''' folder.
    ''' </summary>
    Public ReadOnly Property Parent_Root() As DrawingFolder
        Get
            If _DwgParent Is Nothing Then Return Nothing
            Dim folder As DrawingFolder = _DwgParent
            While True
                If folder.Parent Is Nothing Then Return folder
                folder = folder.Parent
            End While
        End Get
    End Property
    ''' <summary>
    ''' Nothing until the file has been opened or copied.
    ''' </summary>
    Public ReadOnly Property DrawingObjects() As ObjectModel.ReadOnlyCollection(Of DrawingObject)
        Get
            If _dwgObjects Is Nothing Then Return Nothing
            Return _dwgObjects.AsReadOnly
        End Get
    End Property
    Friend Function GetHiddenDrawingObjects() As ObjectModel.ReadOnlyCollection(Of DrawingObject)
        If _DwgObjectsHidden Is Nothing Then Return Nothing
        Return _DwgObjectsHidden.AsReadOnly
    End Function
    Public ReadOnly Property Name() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(_dwgFullPath)
        End Get
    End Property
    Public ReadOnly Property Path() As String
        Get
            Return _dwgFullPath
        End Get
    End Property
    Dim _DwgObjectTypeName As String
    Dim _DwgObjectNameWildCard As String
    Public ImageIcon As System.Drawing.Image
    ''' <summary>
    ''' Reads upper-cased, so setting "layer" on a parentless file reads back "LAYER"; with a parent
    ''' the setter is ignored and the folder's value wins.
    ''' </summary>
    Public Property ObjectTypeName() As String
        Get
            If Parent Is Nothing Then Return _DwgObjectTypeName.ToUpper
            Return _DwgParent.ObjectTypeName.ToUpper
        End Get
        Set(ByVal value As String)
            If Parent Is Nothing Then _DwgObjectTypeName = value
        End Set
    End Property
    Public Property ObjectNameWildCard() As String
        Get
            If Parent Is Nothing Then Return _DwgObjectNameWildCard.ToUpper
            Return _DwgParent.ObjectNameWildCard.ToUpper
        End Get
        Friend Set(ByVal value As String)
            ' Only a parentless file stores the value, but the split is still redone, so a file
            ' under a folder picks up the folder's current wildcard.
            If _DwgParent Is Nothing Then _DwgObjectNameWildCard = value
            If _dwgObjects IsNot Nothing Then UpdateHiddenObjects()
            If _DwgParent Is Nothing Then RaiseEvent WildCardChanged()
        End Set
    End Property
    ''' <summary>
    ''' Reopens only if the file was already open. Because the cache is checked first, the drawing
    ''' is not read again unless ClearSavedDrawingFiles has removed its entry.
    ''' </summary>
    Public Sub Reload()
        _dwgObjects = Nothing
        _DwgObjectsHidden = Nothing
        If _DoneOpen Then
            _DoneOpen = False
            OpenAndFindObjects()
        End If
    End Sub
    ''' <summary>
    ''' Moves one object between the visible and hidden lists; the file must be open, since both
    ''' lists are Nothing before that. Objects that are in neither list are ignored.
    ''' </summary>
    Public Sub HideObject(ByVal dwgObj As DrawingObject, Optional ByVal Hide As Boolean = True)
        If Hide Then
            If _dwgObjects.Contains(dwgObj) Then
                _dwgObjects.Remove(dwgObj)
                _DwgObjectsHidden.Add(dwgObj)
            End If
        Else
            If _DwgObjectsHidden.Contains(dwgObj) Then
                _DwgObjectsHidden.Remove(dwgObj)
                _dwgObjects.Add(dwgObj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts all hidden objects back, then hides every object whose upper-cased name fails Like
    ''' against the upper-cased wildcard. Example: wildcard "A*" with names "A1" and "b2" hides
    ''' "b2". An empty wildcard or "*" leaves everything visible.
    ''' </summary>
    Private Sub UpdateHiddenObjects()
        Dim wildCard As String = ObjectNameWildCard

        _dwgObjects.AddRange(_DwgObjectsHidden.ToArray())
        _DwgObjectsHidden.Clear()

        If wildCard <> "" And wildCard <> "*" Then
            Dim hidden As New List(Of DrawingObject)
            For Each d As DrawingObject In _dwgObjects
                If d.Name.ToUpper Like wildCard = False Then hidden.Add(d)
            Next
            For Each d As DrawingObject In hidden

                _dwgObjects.Remove(d)
            Next
            _DwgObjectsHidden = hidden
        End If
    End Sub
    Private Sub New()
    End Sub
    ''' <summary>
    ''' With a parent, objectName and objectnamewildcard are ignored. The file opens at once unless
    ''' OpenDrawingLater is True and the type name is non-empty.
    ''' </summary>
    Public Sub New(ByVal dwgPath As String, ByVal parent As DrawingFolder, ByVal objectName As String, ByVal objectnamewildcard As String, Optional ByVal OpenDrawingLater As Boolean = False)
        _dwgFullPath = dwgPath
        _DwgParent = parent
        If parent Is Nothing Then
            If objectName IsNot Nothing Then _DwgObjectTypeName = objectName Else _DwgObjectTypeName = ""
            If objectnamewildcard IsNot Nothing Then _DwgObjectNameWildCard = objectnamewildcard Else _DwgObjectNameWildCard = ""
        End If
        If ObjectTypeName = "" Or OpenDrawingLater = False Then OpenAndFindObjects_CallFromFolder()
    End Sub
    Dim _DoneOpen As Boolean
    Public ReadOnly Property DoneOpen() As Boolean
        Get
            Return _DoneOpen
        End Get
    End Property
    ''' <summary>
    ''' Opens the file, then reports completion. A parentless file raises OpenDrawingsDone with a
    ''' list holding only itself; a file with a parent hands itself to the folder's
    ''' OpenAndFindObjectsAndSubFolders. The report still happens when the file was already open.
    ''' </summary>
    Public Sub OpenAndFindObjects()
        OpenAndFindObjects_CallFromFolder()
        If Parent Is Nothing Then
            Dim l As New List(Of DrawingFile)
            l.Add(Me)
            RaiseEvent OpenDrawingsDone(False, l)
        Else
            Parent.OpenAndFindObjectsAndSubFolders(False, Me)

        End If
    End Sub
    Public Sub OpenAndFindObjects_CallFromFolder()
        ' The flag is set before any work, so later or re-entrant calls return early. An empty
        ' type name leaves two empty lists.
        If _DoneOpen Then Exit Sub
        _DoneOpen = True
        _dwgObjects = New List(Of DrawingObject)
        _DwgObjectsHidden = New List(Of DrawingObject)

        If ObjectTypeName = "" Then Exit Sub
        Dim cacheKey As String = ObjectTypeName & "|" & Path
        ' A hit copies the cached objects and skips opening the drawing.
        If SavedDrawingFiles.ContainsKey(cacheKey) Then
            Me.CopyObjectsFrom(SavedDrawingFiles(cacheKey))
            Exit Sub
        End If

        Select Case ObjectTypeName
            Case "LAYOUT", "ALLLAYOUTS", "BLOCK", "XREF", "LAYER", "PAGESETUP"
                Try
                    Dim _Db As Database
                    Dim _Doc As Document = Nothing

                    ' The database is disposed in the Finally block only when no Document comes
                    ' back through _Doc.
                    _Db = Commons1.OpenDwgAsHiddenDatabase(_dwgFullPath, _Doc)

                    Dim _trans As Transaction = Commons1.NewTrans(_Db)
                    Dim newdwg As New AcadDrawing(_Db, _trans)
                    Try
                        Select Case ObjectTypeName
                            Case "LAYOUT"
                                Dim _LayoutDbDct As DBDictionary = _trans.GetObject(_Db.LayoutDictionaryId, OpenMode.ForRead)
                                For Each itm As Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry In _LayoutDbDct
                                    Dim cLo As Layout = _trans.GetObject(itm.Value, OpenMode.ForRead)
                                    ' LAYOUT skips the model tab; ALLLAYOUTS below keeps it.
                                    If cLo.ModelType = False Then
                                        _dwgObjects.Add(New DrawingObject(cLo.LayoutName, Me, cLo.TabOrder))
                                    End If
                                Next
                                SortLayouts()
                            Case "ALLLAYOUTS"
                                Dim _LayoutDbDct As DBDictionary = _trans.GetObject(_Db.LayoutDictionaryId, OpenMode.ForRead)
                                For Each itm As Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry In _LayoutDbDct
                                    Dim cLo As Layout = _trans.GetObject(itm.Value, OpenMode.ForRead)
                                    _dwgObjects.Add(New DrawingObject(cLo.LayoutName, Me, cLo.TabOrder))
                                Next
                                SortLayouts()
                            Case "BLOCK", "XREF"
                                Dim ISxref As Boolean = ObjectTypeName = "XREF"
                                ' BLOCK keeps named, non-anonymous definitions that are neither
                                ' layouts nor external references; XREF keeps any definition with
                                ' an xref status.
                                For Each cBtrId As ObjectId In newdwg.Blocks(OpenMode.ForRead)
                                    Dim bTr As BlockTableRecord = _trans.GetObject(cBtrId, OpenMode.ForRead)
                                    If ISxref = False AndAlso bTr.XrefStatus = XrefStatus.NotAnXref Then
                                        If bTr.IsLayout = False AndAlso bTr.IsFromExternalReference = False AndAlso bTr.IsAnonymous = False Then
                                            _dwgObjects.Add(New DrawingObject(bTr.Name, Me, 0))
                                        End If
                                    ElseIf ISxref = True And bTr.XrefStatus <> XrefStatus.NotAnXref Then
                                        _dwgObjects.Add(New DrawingObject(bTr.Name, Me, 0))
                                    End If
                                Next
                            Case "LAYER"
                                For Each cLtrId As ObjectId In newdwg.Layers(OpenMode.ForRead)
                                    Dim lTr As LayerTableRecord = _trans.GetObject(cLtrId, OpenMode.ForRead)
                                    ' Layer names containing "|" are skipped, which drops layers
                                    ' named with an xref prefix.
                                    If lTr.Name.Contains("|") = False Then
                                        _dwgObjects.Add(New DrawingObject(lTr.Name, Me, 0))
                                    End If
                                Next
                            ' PAGESETUP adds nothing, so its list stays empty.
                            Case "PAGESETUP"
                        End Select
                        ' Handlers get the drawing while its transaction is still open.
                        RaiseEvent DrawingDataIsGoingToClose(newdwg)
                        UpdateHiddenObjects()
                        FinalSortObjects()
                    Finally
                        ' The transaction is committed and disposed even when reading fails.
                        _trans.Commit()
                        _trans.Dispose()
                        If _Doc Is Nothing Then _Db.Dispose()
                    End Try
                Catch ex As Exception
                    ' The message is kept, along with any objects found before the failure.
                    _DwgError = ex.Message
                End Try
                ' The cache entry is built even after an error, so later files with the same key
                ' get the same objects and message without reading the drawing again. The copy has
                ' no parent and an empty wildcard, so all its objects are visible.
                Dim newdrawing As DrawingFile = New DrawingFile(Path, Nothing, ObjectTypeName, "", True)
                newdrawing.CopyObjectsFrom(Me)
                SavedDrawingFiles.Add(cacheKey, newdrawing)
            ' For other type names the handlers fill the list and error text by reference. These
            ' results are not cached and not filtered by the wildcard.
            Case Else
                _DwgError = ""
                RaiseEvent GetCustomDrawingObjects(Me, _dwgObjects, _DwgError)
                _DoneOpen = True

        End Select
    End Sub

    ''' <summary>
    ''' Shares the source's DrawingObject instances rather than cloning them, so their Parent stays
    ''' the file that first created them. Visible and hidden objects are merged, then split again
    ''' with this file's own wildcard.
    ''' </summary>
    Friend Sub CopyObjectsFrom(ByVal source As DrawingFile)
        _DoneOpen = True
        _dwgObjects = New List(Of DrawingObject)
        _DwgObjectsHidden = New List(Of DrawingObject)
        If source.DrawingObjects IsNot Nothing Then
            For Each d In source.DrawingObjects
                _dwgObjects.Add(d)
            Next
            For Each d In source.GetHiddenDrawingObjects()
                _dwgObjects.Add(d)
            Next
        End If
        UpdateHiddenObjects()
        ' Errors are copied too, so a cached failure reappears on every copy.
        _DwgError = source.ErrorMessage
    End Sub


    Private Sub SortLayouts()
        ' List.Sort is not stable, so layouts with equal TabOrder may come out in any order.
        _dwgObjects.Sort(New DrawingOrderComparer())
    End Sub
    Private Sub FinalSortObjects()

    End Sub
    ''' <summary>
    ''' Orders objects by ascending TabOrder.
    ''' </summary>
    Private Class DrawingOrderComparer
        Inherits Comparer(Of DrawingObject)

        Public Overrides Function Compare(ByVal x As DrawingObject, ByVal y As DrawingObject) As Integer

            If x.TabOrder > y.TabOrder Then
                Return 1

            ElseIf x.TabOrder < y.TabOrder Then
                Return -1

            Else
                Return 0

            End If
        End Function
    End Class

End Class


Public Class DrawingObject
    Public Tag As String
    Public Desc As String
    Private _name As String
    Private _parentFile As DrawingFile
    Private _TabOrder As Integer
    Public ReadOnly Property TabOrder() As Integer
        Get
            Return _TabOrder
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property Parent() As DrawingFile
        Get
            Return _parentFile
        End Get
    End Property
    Public XTagObject As Object
    Private Sub New()

    End Sub
    ''' <summary>
    ''' TabOrder stays 0 for blocks, xrefs and layers, which are never sorted.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Parent As DrawingFile, Optional ByVal TabOrder As Integer = 0)
        _name = Name
        _parentFile = Parent
        _TabOrder = TabOrder
    End Sub

End Class
End Namespace
