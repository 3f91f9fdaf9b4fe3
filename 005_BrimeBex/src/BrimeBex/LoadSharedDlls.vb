Imports System.Reflection

Namespace BrimeBex
''' <summary>
''' Registers an assembly resolver on the given application domain for the executable's assembly,
''' leaving the resolving work to AddInBridge.AssemblyLoader.
''' </summary>
Public Class LoadSharedDlls

    Public Shared ExtraFolders As New List(Of String)

    Public Shared Sub Patch(ByVal domain As AppDomain, ByVal exe_assembly As Assembly)
        AddInBridge.AssemblyLoader.RegisterResolver(domain, exe_assembly)
    End Sub
End Class
End Namespace
