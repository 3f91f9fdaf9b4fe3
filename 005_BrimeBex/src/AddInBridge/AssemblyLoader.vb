' Hooks the application domain's AssemblyResolve event so that an assembly the runtime cannot find
' is searched for as a file in a fixed order of folders, and the first existing file is loaded.
' RegisterResolver stores the assembly the handler reads through Asm and attaches ResolveAssembly.
' ResolveAssembly cuts the requested name down to its short form and skips two excluded suffixes.
' It then tries the executing assembly's folder, folders listed in a config file beside it, vendor
' shared folders, shared folders beside and above that folder, and ExtraFolders. If nothing is
' found it returns Nothing, and the load fails as usual.
Namespace AddInBridge
Module AssemblyLoader
    Private Asm As Reflection.Assembly
    Private isRegistered As Boolean
    ''' <summary>
    ''' Both arguments default to the current domain and the executing assembly. Only the first call
    ''' attaches the handler, because isRegistered guards it. A later call, even with another
    ''' domain, attaches nothing and only replaces Asm.
    ''' </summary>
    Public Sub RegisterResolver(Optional ByVal domain As AppDomain = Nothing,
                   Optional ByVal asmEx As Reflection.Assembly = Nothing)
        If domain Is Nothing Then domain = AppDomain.CurrentDomain
        If asmEx Is Nothing Then asmEx = System.Reflection.Assembly.GetExecutingAssembly
        Asm = asmEx
        If Not isRegistered Then
            isRegistered = True
            AddHandler domain.AssemblyResolve, AddressOf ResolveAssembly
        End If
    End Sub

    ''' <summary>
    ''' When the Program Files path matches ProgramFilesPattern, the last ProgramFilesSuffix.Length
    ''' characters are cut off. The result is used for the token in config lines and for the vendor
    ''' fallback path.
    ''' </summary>
    Private Function GetProgramFilesFolder() As String
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        If path Like Resources.LabelStrings.ProgramFilesPattern Then
            path = path.Substring(0, path.Length - Resources.LabelStrings.ProgramFilesSuffix.Length)
        End If
        Return path
    End Function

    Private Function ResolveAssembly(ByVal sender As Object, ByVal e As ResolveEventArgs) As Reflection.Assembly
        Dim refAsm = Asm.GetReferencedAssemblies
        Dim aName As String
        Dim refAsmEx As Reflection.Assembly
        ' A name requested without the separator (a short name) is taken whole.
        Dim separatorIndex As Integer = e.Name.IndexOf(Resources.LabelStrings.NameSeparator)
        aName = If(separatorIndex < 0, e.Name, e.Name.Substring(0, separatorIndex))
        ' Names with either excluded suffix are never searched for, so the handler returns Nothing
        ' for them at once.
        If aName.EndsWith(Resources.LabelStrings.ExcludedNameSuffix1) Then
            refAsmEx = Nothing
        ElseIf aName.EndsWith(Resources.LabelStrings.ExcludedNameSuffix2) Then
            refAsmEx = Nothing
        Else
            Dim asmDir As String
            asmDir = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

            Dim ProgramData As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            Dim UserData As String
            Dim ProgramFiles As String = GetProgramFilesFolder()
            UserData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            Dim asmPath As String = IO.Path.Combine(asmDir, aName & Resources.LabelStrings.AssemblyExtension)
            If Not IO.File.Exists(asmPath) Then
                ' This config file is read only when the assembly is not directly beside the
                ' executing assembly.
                Dim cfgPath As String = IO.Path.Combine(asmDir, Resources.LabelStrings.FolderListFileName)
                If IO.File.Exists(cfgPath) Then
                    Try
                        Using fs As New IO.FileStream(cfgPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                            Using reader As New IO.StreamReader(fs)
                                Dim aCfgtPath As New List(Of String)
                                Dim CurLine As String
                                While Not reader.EndOfStream
                                    ' Replace is case-sensitive and runs after ToLower, so a token
                                    ' matches only if the resource token is lower case.
                                    CurLine = reader.ReadLine.Trim
                                    CurLine = CurLine.ToLower
                                    CurLine = CurLine.Replace(Resources.LabelStrings.ProgramDataToken, ProgramData)
                                    CurLine = CurLine.Replace(Resources.LabelStrings.ProgramFilesToken, ProgramFiles)
                                    CurLine = CurLine.Replace(Resources.LabelStrings.UserDataToken, UserData)
                                    ' A line that throws, such as one holding illegal path
                                    ' characters, is skipped and reading goes on.
                                    Try
                                        If IO.Directory.Exists(CurLine) Then
                                            asmPath = IO.Path.Combine(CurLine, aName & Resources.LabelStrings.AssemblyExtension)
                                            ' Leaving the loop keeps asmPath on the found file. If
                                            ' no listed folder has it, asmPath holds a missing
                                            ' path and the checks below go on.
                                            If IO.File.Exists(asmPath) Then Exit While
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End While
                            End Using
                        End Using
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' Each fallback runs only while the previous candidate does not exist, so the first
            ' hit wins.
            If Not IO.File.Exists(asmPath) Then asmPath = IO.Path.Combine(ProgramData, Resources.LabelStrings.VendorFolder, Resources.LabelStrings.SharedFolder, aName & Resources.LabelStrings.AssemblyExtension)
            If Not IO.File.Exists(asmPath) Then asmPath = IO.Path.Combine(GetProgramFilesFolder(), Resources.LabelStrings.VendorFolder, Resources.LabelStrings.SharedFolder, aName & Resources.LabelStrings.AssemblyExtension)
            ' This candidate looks in the parent of the executing assembly's folder, while the
            ' next one looks inside that folder.
            If Not IO.File.Exists(asmPath) Then asmPath = IO.Path.Combine(IO.Path.GetDirectoryName(asmDir), Resources.LabelStrings.SharedFolder, aName & Resources.LabelStrings.AssemblyExtension)
            If Not IO.File.Exists(asmPath) Then asmPath = IO.Path.Combine(asmDir, Resources.LabelStrings.SharedFolder, aName & Resources.LabelStrings.AssemblyExtension)
            If Not IO.File.Exists(asmPath) Then
                ' If none of the extra folders has the file, asmPath ends on a missing path and
                ' the result is Nothing.
                For Each folder As String In BrimeBex.LoadSharedDlls.ExtraFolders
                    asmPath = IO.Path.Combine(folder, aName & Resources.LabelStrings.AssemblyExtension)
                    If IO.File.Exists(asmPath) Then Exit For
                Next
            End If
            If IO.File.Exists(asmPath) Then
                refAsmEx = Reflection.Assembly.LoadFrom(asmPath)
            Else
                refAsmEx = Nothing
            End If
        End If
        Return refAsmEx
    End Function
End Module
End Namespace
