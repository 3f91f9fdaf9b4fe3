Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Where the tests find their data, and the helpers the test classes share.
''' </summary>
Public Module TestData
    ''' <summary>Plot's activation gate, opened by the tests that begin behind the licence check.</summary>
    Public ReadOnly gate As FieldInfo = GetType(BrimeBex.Plot).GetField("IsActivated", BindingFlags.NonPublic Or BindingFlags.Static)

    ''' <summary>The path of a file under tests/data, found by walking up from the test assembly's folder.</summary>
    Public Function DataPath(ByVal relativePath As String) As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "tests", "data"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "tests", "data", relativePath)
    End Function

    Public Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Function Member(ByVal obj As Object, ByVal name As String, Optional ByVal type As Type = Nothing) As Object
        Return If(type, obj.GetType()).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function

    ' Calls a non-public instance method, declared on the object's class or on one below it.
    Public Function CallPrivate(ByVal obj As Object, ByVal name As String, ParamArray args As Object()) As Object
        Dim t As Type = obj.GetType()
        Dim m As MethodInfo = Nothing
        Do While m Is Nothing
            m = t.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            t = t.BaseType
        Loop
        Return m.Invoke(obj, args)
    End Function

    Public Function FindNode(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim f As TreeNode = FindNode(n.Nodes, text)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    ' Drops the paths on the tree as a file manager does: the tree view's DragEnter, then DragDrop.
    Public Sub Drop(ByVal tree As TreeView, ParamArray paths As String())
        Dim args As New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        For Each handler As String In {"OnDragEnter", "OnDragDrop"}
            CallPrivate(tree, handler, args)
        Next
    End Sub

    ' Answers the modal dialogs in turn from a timer ticking in their message loops: a file dialog gets
    ' the next path typed and Open/Save, a folder dialog the next folder and OK; a message box is read
    ' into messages and closed.
    Public Sub Answering(ByVal answers As String(), ByVal messages As List(Of String), ByVal action As Action)
        Dim queue As New Queue(Of String)(answers)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToArray()
                    If Not f.Visible Then Continue For
                    If f.GetType().Name = "MessageBoxForm" Then
                        messages.Add(CStr(Member(f, "msgbox_text")))
                        f.Close()
                    ElseIf f.GetType().Name = "DialogForm" Then
                        Dim dialog As Object = Member(f, "owner")
                        If TypeOf dialog Is FolderBrowserDialog Then
                            CType(dialog, FolderBrowserDialog).SelectedPath = queue.Dequeue()
                            f.DialogResult = DialogResult.OK
                        Else
                            CType(Member(dialog, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = queue.Dequeue()
                            CType(Member(dialog, "openSaveButton", GetType(FileDialog)), Button).PerformClick()
                        End If
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub
End Module
