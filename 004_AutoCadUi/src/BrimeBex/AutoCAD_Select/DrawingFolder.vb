Imports System.IO

Namespace BrimeBex.AutoCAD_Select
''' <summary>
''' A folder of drawings, with its subfolders when asked for. The files and subfolders inside it
''' use the object type and name wildcard of the top folder.
''' </summary>
Public Class DrawingFolder
    ''' <summary>
    ''' Raised on the top folder before each drawing is opened. A handler sets cancel to stop the
    ''' opening; index counts from 1 up to count.
    ''' </summary>
    Public Event OpenDrawing(ByVal dwg As DrawingFile, ByRef cancel As Boolean, ByVal index As Integer, ByVal count As Integer)
    Public Event OpenDrawingsDone(ByVal cancelled As Boolean, ByVal dwgs As List(Of DrawingFile))
    Public Event WildCardChanged()
    'Objects
    Private _folderPath As String, _FolderParent As DrawingFolder
    Private _subFolders As New List(Of DrawingFolder), _dwgFiles As New List(Of DrawingFile)
    Private _FileFilter As String()
    Dim _FolderObjectTypeName As String
    Dim _FolderObjectNameWildCard As String

    Public ReadOnly Property Name() As String
        Get
            ' A trailing separator would give an empty name, so it is trimmed first. A drive root
            ' has no name and shows its path.
            Dim n As String = IO.Path.GetFileName(_folderPath.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar))
            If n = "" Then Return _folderPath
            Return n
        End Get
    End Property
    Public ReadOnly Property Path() As String
        Get
            Return _folderPath
        End Get
    End Property
    Public ReadOnly Property Parent() As DrawingFolder
        Get
            Return _FolderParent
        End Get
    End Property
    ''' <summary>
    ''' Direct subfolders only, sorted by name. Empty when the folder was made without subfolders.
    ''' </summary>
    Public ReadOnly Property SubFolders() As ObjectModel.ReadOnlyCollection(Of DrawingFolder)
        Get
            Return _subFolders.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Drawings directly in this folder, sorted by name.
    ''' </summary>
    Public ReadOnly Property DrawingFiles() As ObjectModel.ReadOnlyCollection(Of DrawingFile)
        Get
            Return _dwgFiles.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Every folder below this one, at any depth, each before its own subfolders. This folder is
    ''' not included.
    ''' </summary>
    Public ReadOnly Property AllSubFolders() As List(Of DrawingFolder)
        Get
            Dim l As New List(Of DrawingFolder)
            For Each f In _subFolders
                l.Add(f)
                l.AddRange(f.AllSubFolders)
            Next
            Return l
        End Get
    End Property
    ''' <summary>
    ''' Every drawing in this folder and below it, in tree order: the drawings of the subfolders
    ''' first, then the folder's own.
    ''' </summary>
    Public ReadOnly Property AllDrawings() As List(Of DrawingFile)
        Get
            Dim l As New List(Of DrawingFile)
            For Each f In _subFolders
                l.AddRange(f.AllDrawings)
            Next
            l.AddRange(_dwgFiles)
            Return l
        End Get
    End Property
    ''' <summary>
    ''' Counts the drawings of this folder and of all folders below it.
    ''' </summary>
    Public Function CountDrawings() As Integer
        Dim count As Integer = _dwgFiles.Count
        For Each f In _subFolders
            count += f.CountDrawings
        Next
        Return count
    End Function

    Public Property ObjectTypeName() As String
        Get
            ' Subfolders use the top folder's type, and their own setters are ignored.
            If _FolderParent Is Nothing Then Return _FolderObjectTypeName.ToUpper
            Return _FolderParent.ObjectTypeName
        End Get
        Set(ByVal value As String)
            ' Only the name is changed; the drawings are read again by their own Reload.
            If _FolderParent Is Nothing Then
                If value Is Nothing Then value = ""
                _FolderObjectTypeName = value
            End If
        End Set
    End Property
    Public Property ObjectNameWildCard() As String
        Get
            If _FolderParent Is Nothing Then Return _FolderObjectNameWildCard.ToUpper
            Return _FolderParent.ObjectNameWildCard
        End Get
        Friend Set(ByVal value As String)
            If value Is Nothing Then value = ""
            If _FolderParent Is Nothing Then _FolderObjectNameWildCard = value
            ' Each drawing filters its loaded objects again with the wildcard it reads from its
            ' folder. Only the top folder raises WildCardChanged, once for all of them.
            For Each dwg In AllDrawings
                dwg.ObjectNameWildCard = value
            Next
            If _FolderParent Is Nothing Then RaiseEvent WildCardChanged()
        End Set
    End Property

    ''' <summary>
    ''' Reads the folder's drawings and, with IncludeSubFolders, its subfolders at any depth. The
    ''' drawings are not opened here when OpenDrawingLater is True (the default); OpenAndFindObjects
    ''' opens them. The filter holds file name patterns such as "A-*.dwg"; when given, only the
    ''' drawings whose file name matches one of them are kept.
    ''' </summary>
    Public Sub New(ByVal folderPath As String, ByVal parent As DrawingFolder, ByVal objectName As String, ByVal objectnamewildcard As String, Optional ByVal IncludeSubFolders As Boolean = True, Optional ByVal OpenDrawingLater As Boolean = True, Optional ByVal filter As String() = Nothing)
        _folderPath = folderPath
        _FolderParent = parent
        _FileFilter = filter
        If parent Is Nothing Then
            If objectName IsNot Nothing Then _FolderObjectTypeName = objectName Else _FolderObjectTypeName = ""
            If objectnamewildcard IsNot Nothing Then _FolderObjectNameWildCard = objectnamewildcard Else _FolderObjectNameWildCard = ""
        End If

        ' Subfolders first, so the type name above is set before any file asks its folder for it.
        If IncludeSubFolders Then
            Dim dirs As String() = New String() {}
            Try
                dirs = Directory.GetDirectories(_folderPath)
            Catch ex As Exception
            End Try
            Array.Sort(dirs, StringComparer.OrdinalIgnoreCase)
            For Each d In dirs
                _subFolders.Add(New DrawingFolder(d, Me, Nothing, Nothing, True, OpenDrawingLater, filter))
            Next
        End If

        Dim files As String() = New String() {}
        Try
            files = Directory.GetFiles(_folderPath)
        Catch ex As Exception
        End Try
        Array.Sort(files, StringComparer.OrdinalIgnoreCase)
        For Each f In files
            ' The extension is compared in upper case, so "a.DWG" counts as well.
            If IO.Path.GetExtension(f).ToUpper = ".DWG" AndAlso MatchFilter(IO.Path.GetFileName(f)) Then
                _dwgFiles.Add(New DrawingFile(f, Me, Nothing, Nothing, OpenDrawingLater))
            End If
        Next
    End Sub

    Private Function MatchFilter(ByVal fileName As String) As Boolean
        If _FileFilter Is Nothing OrElse _FileFilter.Length = 0 Then Return True
        For Each pattern In _FileFilter
            If pattern IsNot Nothing AndAlso fileName.ToUpper Like pattern.ToUpper Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns this folder, a folder below it, or one of their drawings whose path equals the
    ''' given path (case-insensitive, a trailing separator ignored); Nothing when none does.
    ''' </summary>
    Public Function Has(ByVal path As String) As Object
        Dim p As String = NormalPath(path)
        If p = NormalPath(_folderPath) Then Return Me
        For Each dwg In _dwgFiles
            If p = NormalPath(dwg.Path) Then Return dwg
        Next
        For Each f In _subFolders
            Dim o As Object = f.Has(path)
            If o IsNot Nothing Then Return o
        Next
        Return Nothing
    End Function
    Private Shared Function NormalPath(ByVal path As String) As String
        If path Is Nothing Then Return ""
        Return path.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar).ToLower
    End Function

    ''' <summary>
    ''' Opens every drawing of this folder and below it that is not opened yet. cancel comes back
    ''' True when an OpenDrawing handler stopped it.
    ''' </summary>
    Public Sub OpenAndFindObjects(ByRef cancel As Boolean)
        OpenAndFindObjectsAndSubFolders(cancel)
    End Sub
    ''' <summary>
    ''' With a drawing given, only that drawing is opened and reported, as DrawingFile's
    ''' OpenAndFindObjects does for a file inside a folder. Otherwise every drawing of this folder
    ''' and its subfolders that is not opened yet is opened, one OpenDrawing before each, and
    ''' OpenDrawingsDone lists the drawings opened, also after a cancel. Both events are raised on
    ''' the top folder, where the tree builder listens.
    ''' </summary>
    Public Sub OpenAndFindObjectsAndSubFolders(ByRef cancel As Boolean, Optional ByVal dwg As DrawingFile = Nothing)
        cancel = False
        Dim toOpen As New List(Of DrawingFile)
        If dwg IsNot Nothing Then
            toOpen.Add(dwg)
        Else
            For Each d In AllDrawings
                If d.DoneOpen = False Then toOpen.Add(d)
            Next
        End If
        Dim opened As New List(Of DrawingFile)
        Dim index As Integer = 0
        For Each d In toOpen
            index += 1
            ' A drawing already opened by its own call needs no progress step.
            If d.DoneOpen = False Then
                OnOpenDrawing(d, cancel, index, toOpen.Count)
                If cancel Then Exit For
                d.OpenAndFindObjects_CallFromFolder()
            End If
            opened.Add(d)
        Next
        OnOpenDrawingsDone(cancel, opened)
    End Sub

    Private Sub OnOpenDrawing(ByVal dwg As DrawingFile, ByRef cancel As Boolean, ByVal index As Integer, ByVal count As Integer)
        If _FolderParent IsNot Nothing Then
            _FolderParent.OnOpenDrawing(dwg, cancel, index, count)
        Else
            RaiseEvent OpenDrawing(dwg, cancel, index, count)
        End If
    End Sub
    Private Sub OnOpenDrawingsDone(ByVal cancelled As Boolean, ByVal dwgs As List(Of DrawingFile))
        If _FolderParent IsNot Nothing Then
            _FolderParent.OnOpenDrawingsDone(cancelled, dwgs)
        Else
            RaiseEvent OpenDrawingsDone(cancelled, dwgs)
        End If
    End Sub
End Class
End Namespace
