Imports System.IO

''' <summary>
''' Where the tests find their data.
''' </summary>
Public Module TestData
    ''' <summary>The path of a file under tests/data, found by walking up from the test assembly's folder.</summary>
    Public Function DataPath(ByVal relativePath As String) As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "tests", "data"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "tests", "data", relativePath)
    End Function
End Module
