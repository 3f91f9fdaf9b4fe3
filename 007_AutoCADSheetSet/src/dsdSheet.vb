''' <summary>
''' One layout of a drawing in a publish list.
''' </summary>
Public Class dsdSheet

    Public Tag As String
    Public XTagObject As Object

    Private mParent As dsdSet
    Private mPath As String
    Private mName As String

    Friend Sub New(ByVal parent As dsdSet, ByVal dwgPath As String, ByVal layoutName As String)
        Me.mParent = parent
        Me.mPath = dwgPath
        Me.mName = layoutName
    End Sub

    ''' <summary>
    ''' The drawing path.
    ''' </summary>
    Public ReadOnly Property Path As String
        Get
            Return mPath
        End Get
    End Property

    ''' <summary>
    ''' The layout name.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' The drawing's file name with extension; either separator counts, so "C:\P\A-101.dwg" gives
    ''' "A-101.dwg" on every platform.
    ''' </summary>
    Public ReadOnly Property DrawingName As String
        Get
            Return mPath.Substring(mPath.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Get
    End Property

    Public ReadOnly Property Parent As dsdSet
        Get
            Return mParent
        End Get
    End Property

End Class
