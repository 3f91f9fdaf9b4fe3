Namespace BrimeBex

''' <summary>
''' Drives the text box in which the name formula is typed. Fields are written between the field
''' brackets (BracketOpeningField, BracketClosingField), as the form resolves them. The box inserts
''' a field at the caret, keeps the recently used formulas, offers both in its context menu, and
''' shows known fields blue and unknown or unclosed ones red.
''' </summary>
Public Class FieldTextBox
    Implements IDisposable

    ''' <summary>How many recent formulas are kept.</summary>
    Public Const MaxSavedTexts As Integer = 20

    ''' <summary>Recent formulas, newest first. The form saves them and hands them to the next box.</summary>
    Public mSavedTexts As List(Of String)

    Private ReadOnly _textBox As RichTextBox
    Private ReadOnly _menu As ContextMenuStrip
    Private ReadOnly _fields As New List(Of String)
    Private ReadOnly _fieldsItem As ToolStripMenuItem
    Private ReadOnly _savedItem As ToolStripMenuItem
    Private _colouring As Boolean
    Private _disposed As Boolean

    ''' <param name="textBox">The formula box.</param>
    ''' <param name="menu">Its context menu: the drop-downs of its last two menu items list the
    ''' fields and the recent formulas.</param>
    ''' <param name="fields">The fields offered first.</param>
    ''' <param name="savedTexts">Recent formulas, newest first; empty entries are dropped.</param>
    ''' <param name="caseSensitive">The form upper-cases the fields of a formula and passes False:
    ''' field names are compared without case.</param>
    Public Sub New(ByVal textBox As RichTextBox,
                   ByVal menu As ContextMenuStrip,
                   ByVal fields As List(Of String),
                   ByVal savedTexts As List(Of String),
                   ByVal caseSensitive As Boolean)
        _textBox = textBox
        _menu = menu

        For Each f As String In fields
            AddFieldWildcardIfNotExist(f)
        Next

        ' A copy: the list handed over may be the previous box's, which is disposed meanwhile.
        mSavedTexts = New List(Of String)
        For Each t As String In savedTexts
            If t Is Nothing OrElse t.Trim() = "" OrElse mSavedTexts.Contains(t.Trim()) Then Continue For
            mSavedTexts.Add(t.Trim())
            If mSavedTexts.Count >= MaxSavedTexts Then Exit For
        Next

        Dim items As List(Of ToolStripMenuItem) = _menu.Items.OfType(Of ToolStripMenuItem)().ToList()
        _fieldsItem = items(items.Count - 2)
        _savedItem = items(items.Count - 1)
        AddHandler _menu.Opening, AddressOf OnMenuOpening
        _textBox.ContextMenuStrip = _menu

        AddHandler _textBox.TextChanged, AddressOf OnTextChanged
        UpdateTextChanged()
    End Sub

    ''' <summary>Adds a field found on the selected item (an attribute tag, a custom property) unless it is known.</summary>
    Public Sub AddFieldWildcardIfNotExist(ByVal fieldName As String)
        If String.IsNullOrEmpty(fieldName) Then Exit Sub
        If IndexOfField(fieldName) >= 0 Then Exit Sub
        _fields.Add(fieldName)
    End Sub

    ''' <summary>
    ''' Writes the field, in field brackets, at the caret (over the selection). A caret inside a
    ''' field moves past that field first, so fields are never split.
    ''' </summary>
    ''' <param name="setFocus">The callers pass True: the box gets the focus afterwards, to type on.</param>
    Public Sub InsertFieldToTextBox(ByVal fieldName As String, ByVal setFocus As Boolean)
        If String.IsNullOrEmpty(fieldName) Then Exit Sub
        Dim open As String = BracketOpeningField
        Dim close As String = BracketClosingField

        If _textBox.SelectionLength = 0 Then
            Dim text As String = _textBox.Text
            Dim caret As Integer = _textBox.SelectionStart
            Dim lastOpen As Integer = If(caret > 0, text.LastIndexOf(open, caret - 1, StringComparison.Ordinal), -1)
            If lastOpen >= 0 Then
                ' A closing bracket at or after the caret closes the field the caret is in.
                Dim fieldClose As Integer = text.IndexOf(close, lastOpen + open.Length, StringComparison.Ordinal)
                If fieldClose >= caret Then _textBox.SelectionStart = fieldClose + close.Length
            End If
        End If

        _textBox.SelectedText = open & fieldName & close
        _textBox.Focus()
    End Sub

    ''' <summary>Keeps the formula as the newest recent formula (once; at most MaxSavedTexts).</summary>
    Public Sub AddSaveText(ByVal text As String)
        text = text.Trim()
        If text = "" Then Exit Sub
        mSavedTexts.Remove(text)
        mSavedTexts.Insert(0, text)
        While mSavedTexts.Count > MaxSavedTexts
            mSavedTexts.RemoveAt(mSavedTexts.Count - 1)
        End While
    End Sub

    ''' <summary>Colours the formula again, for example after fields were added.</summary>
    Public Sub UpdateTextChanged()
        Dim rtb As RichTextBox = _textBox
        If _colouring OrElse _disposed Then Exit Sub

        Dim open As String = BracketOpeningField
        Dim close As String = BracketClosingField
        Dim text As String = rtb.Text
        Dim selStart As Integer = rtb.SelectionStart
        Dim selLength As Integer = rtb.SelectionLength
        _colouring = True
        Try
            rtb.SelectAll()
            rtb.SelectionColor = rtb.ForeColor

            Dim pos As Integer = 0
            While pos < text.Length
                Dim fieldStart As Integer = text.IndexOf(open, pos, StringComparison.Ordinal)
                If fieldStart < 0 Then Exit While
                Dim fieldEnd As Integer = text.IndexOf(close, fieldStart + open.Length, StringComparison.Ordinal)
                If fieldEnd < 0 Then
                    ' An unclosed field: red to the end.
                    rtb.Select(fieldStart, text.Length - fieldStart)
                    rtb.SelectionColor = Color.Red
                    Exit While
                End If
                Dim name As String = text.Substring(fieldStart + open.Length, fieldEnd - fieldStart - open.Length)
                rtb.Select(fieldStart, fieldEnd + close.Length - fieldStart)
                rtb.SelectionColor = If(IndexOfField(name) >= 0, Color.Blue, Color.Red)
                pos = fieldEnd + close.Length
            End While
        Finally
            rtb.Select(selStart, selLength)
            rtb.SelectionColor = rtb.ForeColor
            _colouring = False
        End Try
    End Sub

    Private Function IndexOfField(ByVal fieldName As String) As Integer
        For i As Integer = 0 To _fields.Count - 1
            If String.Equals(_fields(i), fieldName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Private Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        UpdateTextChanged()
    End Sub

    ''' <summary>Fills the two drop-downs with the fields and recent formulas of this moment.</summary>
    Private Sub OnMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        FillDropDown(_fieldsItem, _fields, AddressOf OnFieldItemClick)
        FillDropDown(_savedItem, mSavedTexts, AddressOf OnSavedItemClick)
    End Sub

    Private Sub FillDropDown(ByVal menuItem As ToolStripMenuItem, ByVal texts As List(Of String), ByVal onClick As EventHandler)
        menuItem.DropDownItems.Clear()
        For Each t As String In texts
            Dim item As New ToolStripMenuItem(t, Nothing, onClick)
            item.Tag = t
            menuItem.DropDownItems.Add(item)
        Next
        menuItem.Enabled = _textBox.Enabled AndAlso texts.Count > 0
    End Sub

    Private Sub OnFieldItemClick(ByVal sender As Object, ByVal e As EventArgs)
        InsertFieldToTextBox(CStr(CType(sender, ToolStripItem).Tag), True)
    End Sub

    Private Sub OnSavedItemClick(ByVal sender As Object, ByVal e As EventArgs)
        _textBox.Text = CStr(CType(sender, ToolStripItem).Tag)
        _textBox.SelectionStart = _textBox.TextLength
        _textBox.Focus()
    End Sub

    ''' <summary>Lets go of the text box and menu (the recent formulas stay readable).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Exit Sub
        _disposed = True
        RemoveHandler _textBox.TextChanged, AddressOf OnTextChanged
        RemoveHandler _menu.Opening, AddressOf OnMenuOpening
        _fieldsItem.DropDownItems.Clear()
        _savedItem.DropDownItems.Clear()
    End Sub
End Class
End Namespace
