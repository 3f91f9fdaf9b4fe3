Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace BrimeBex

''' <summary>
''' The block definitions of one drawing with their inserts and attribute values, read to find the
''' title blocks by block name. A drawing that is open in the host is read from its document's
''' database, any other drawing from a side database. Loaded results are kept per drawing and
''' block names until Clear, so a drawing read while it was open (LoadDrawing with the drawing) is
''' not read again for the same block names.
''' </summary>
Public Class DwgData
    Inherits ObjectModel.ReadOnlyCollection(Of BdefData)

    Private Shared ReadOnly _loaded As New Dictionary(Of String, DwgData)(StringComparer.OrdinalIgnoreCase)

    Private _errorOpen As Boolean
    Private _errorOpenMsg As String = ""

    Private Sub New()
        MyBase.New(New List(Of BdefData))
    End Sub

    ''' <summary>True when the drawing could not be read; the data is then empty.</summary>
    Public ReadOnly Property errorOpen As Boolean
        Get
            Return _errorOpen
        End Get
    End Property

    ''' <summary>Why the drawing could not be read; "" when it was read.</summary>
    Public ReadOnly Property errorOpenMsg As String
        Get
            Return _errorOpenMsg
        End Get
    End Property

    ''' <summary>Forgets every loaded drawing, so the next LoadDrawing reads the drawing again.</summary>
    Public Shared Sub Clear()
        _loaded.Clear()
    End Sub

    ''' <summary>
    ''' Reads the drawing at dwgPath, or the open drawing when one is given (its database and the
    ''' transaction it is read in; dwgPath is then its file name). An earlier result for the same
    ''' drawing and block names is returned when there is one (the given open drawing is always
    ''' read), and this result is kept for later calls. The inserts on every layout are listed,
    ''' without nested ones and without position entries: every caller passes useCache True,
    ''' includeNested and includePosition False and layoutNames Nothing.
    ''' </summary>
    ''' <param name="blockNames">Block names to match, without case; each entry may hold several
    ''' names separated by commas and Like wildcards (* ? # [...]).</param>
    ''' <param name="drawing">The drawing when it is open and being read; Nothing to open dwgPath.</param>
    Public Shared Function LoadDrawing(ByVal dwgPath As String,
                                       ByVal blockNames As String(),
                                       ByVal useCache As Boolean,
                                       ByVal includeNested As Boolean,
                                       ByVal includePosition As Boolean,
                                       ByVal layoutNames As String(),
                                       ByVal drawing As AcadDrawing) As DwgData
        Dim key As String = CacheKey(dwgPath, blockNames)
        If drawing Is Nothing AndAlso _loaded.ContainsKey(key) Then Return _loaded(key)

        Dim result As New DwgData
        Try
            If drawing IsNot Nothing Then
                result.Read(drawing.Database, drawing.Transaction, blockNames)
            Else
                Dim lockingDoc As Document = Nothing
                Dim db As Database = Commons1.OpenDwgAsHiddenDatabase(dwgPath, lockingDoc)
                Try
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        result.Read(db, tr, blockNames)
                        tr.Commit()
                    End Using
                Finally
                    ' A side database belongs to this call; an open document's database does not.
                    If lockingDoc Is Nothing Then db.Dispose()
                End Try
            End If
        Catch ex As System.Exception
            result.Items.Clear()
            result._errorOpen = True
            result._errorOpenMsg = ex.Message
        End Try

        ' Failed reads are not kept, so a drawing that is fixed or restored is read next time.
        If Not result._errorOpen Then _loaded(key) = result
        Return result
    End Function

    Private Sub Read(ByVal db As Database, ByVal tr As Transaction, ByVal blockNames As String())
        Dim patterns As List(Of String) = SplitPatterns(blockNames)
        Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)

        ' Every named block definition, in table order. Layout spaces and anonymous blocks are no
        ' title blocks; inserts of an anonymous copy of a dynamic block count for the dynamic block.
        Dim defs As New Dictionary(Of ObjectId, BdefData)
        For Each btrId As ObjectId In bt
            Dim btr As BlockTableRecord = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
            If btr.IsLayout OrElse btr.IsAnonymous Then Continue For
            Dim bdef As New BdefData(btr.Name, NameMatches(btr.Name, patterns))
            defs(btrId) = bdef
            Items.Add(bdef)
        Next

        ' Inserts are found in the layout spaces that own them, each giving "[layout name]".
        For Each ownerId As ObjectId In bt
            Dim owner As BlockTableRecord = CType(tr.GetObject(ownerId, OpenMode.ForRead), BlockTableRecord)
            If Not owner.IsLayout Then Continue For
            Dim lo As Layout = CType(tr.GetObject(owner.LayoutId, OpenMode.ForRead), Layout)
            Dim layoutText As String = Resources.LabelStrings.LayoutPrefix & lo.LayoutName & Resources.LabelStrings.LayoutSuffix

            For Each entId As ObjectId In owner
                Dim br As BlockReference = TryCast(tr.GetObject(entId, OpenMode.ForRead), BlockReference)
                If br Is Nothing Then Continue For
                Dim bdef As BdefData = Nothing
                If Not defs.TryGetValue(br.DynamicBlockTableRecord, bdef) Then Continue For
                bdef.Add(New BrefData(br, layoutText, tr))
            Next
        Next
    End Sub

    Private Shared Function SplitPatterns(ByVal blockNames As String()) As List(Of String)
        Dim patterns As New List(Of String)
        For Each entry As String In blockNames
            For Each part As String In entry.Split(","c)
                Dim name As String = part.Trim()
                If name <> "" Then patterns.Add(name.ToUpperInvariant())
            Next
        Next
        Return patterns
    End Function

    ''' <summary>Exact or Like match of the upper-cased name (Option Compare Binary is case-sensitive).</summary>
    Private Shared Function NameMatches(ByVal blockName As String, ByVal patterns As List(Of String)) As Boolean
        Dim name As String = blockName.ToUpperInvariant()
        For Each pattern As String In patterns
            If name = pattern Then Return True
            Try
                If name Like pattern Then Return True
            Catch ex As ArgumentException
                ' A malformed pattern (an unclosed "[") only matches exactly.
            End Try
        Next
        Return False
    End Function

    Private Shared Function CacheKey(ByVal dwgPath As String, ByVal blockNames As String()) As String
        Dim fullPath As String = dwgPath
        Try
            fullPath = IO.Path.GetFullPath(dwgPath)
        Catch ex As System.Exception
        End Try
        Return fullPath & vbLf & String.Join(",", SplitPatterns(blockNames))
    End Function
End Class

''' <summary>A block definition of the drawing and its inserts.</summary>
Public Class BdefData
    Inherits ObjectModel.ReadOnlyCollection(Of BrefData)

    Private ReadOnly _name As String
    Private ReadOnly _matched As Boolean

    Friend Sub New(ByVal name As String, ByVal matched As Boolean)
        MyBase.New(New List(Of BrefData))
        _name = name
        _matched = matched
    End Sub

    ''' <summary>The block's name (for a dynamic block, the dynamic block's own name).</summary>
    Public ReadOnly Property EffectiveName As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>True when the name matches one of the block names asked for.</summary>
    Public ReadOnly Property matched As Boolean
        Get
            Return _matched
        End Get
    End Property

    Friend Sub Add(ByVal bref As BrefData)
        Items.Add(bref)
    End Sub
End Class

''' <summary>One insert of a block: where it is, its handle and its attribute values.</summary>
Public Class BrefData
    Inherits ObjectModel.ReadOnlyCollection(Of AttData)

    Private ReadOnly _layout As String
    Private ReadOnly _handle As String

    Friend Sub New(ByVal br As BlockReference, ByVal layout As String, ByVal tr As Transaction)
        MyBase.New(New List(Of AttData))
        _layout = layout
        _handle = br.Handle.ToString()

        ' A tag used again in the same insert gets a number, so each value keeps its own field.
        Dim seen As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each attId As ObjectId In br.AttributeCollection
            Dim att As AttributeReference = TryCast(tr.GetObject(attId, OpenMode.ForRead), AttributeReference)
            If att Is Nothing Then Continue For
            Dim count As Integer = 0
            seen.TryGetValue(att.Tag, count)
            count += 1
            seen(att.Tag) = count
            Dim tagFull As String = If(count = 1, att.Tag, att.Tag & " " & count.ToString())
            Items.Add(New AttData(tagFull, att.TextString))
        Next
    End Sub

    ''' <summary>"[layout name]" of the layout the insert is on.</summary>
    Public ReadOnly Property layout As String
        Get
            Return _layout
        End Get
    End Property

    ''' <summary>The insert's handle, hexadecimal (as Commons1.Handent takes it).</summary>
    Public ReadOnly Property handle As String
        Get
            Return _handle
        End Get
    End Property

End Class

''' <summary>One attribute value of an insert.</summary>
Public Class AttData
    Private ReadOnly _tagFull As String
    Private ReadOnly _value As String

    Friend Sub New(ByVal tagFull As String, ByVal value As String)
        _tagFull = tagFull
        _value = If(value, "")
    End Sub

    ''' <summary>The field name: the attribute tag, numbered from its second use in the insert ("REV 2").</summary>
    Public ReadOnly Property TagFull As String
        Get
            Return _tagFull
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    ''' <summary>Always False: no position entries are made (no caller asks for them).</summary>
    Public ReadOnly Property IsPositionOrDynProp As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
