Imports System.Drawing

Namespace AddInBridge
''' <summary>
''' The add-in's images. The original pictures are not available: every member returns a blank
''' (transparent) placeholder of the size its control expects, made in code, so no resource file
''' is needed.
''' </summary>
Friend Module Images

    ''' <summary>Form icon of the publish window.</summary>
    Public ReadOnly Property PublishFormIcon As Icon
        Get
            Return BlankIcon(16)
        End Get
    End Property

    ''' <summary>Lisp button while a lisp file is chosen.</summary>
    Public ReadOnly Property LispChosenImage As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    ''' <summary>Lisp button while no lisp file is chosen.</summary>
    Public ReadOnly Property NoLispImage As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property Progfiles_24x As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property List_Bullets_24 As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property Prefences_24x As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property Continue_24x As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property Delete_16x As Bitmap
        Get
            Return New Bitmap(16, 16)
        End Get
    End Property

    Public ReadOnly Property pdf_lock As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property Attachments_24x As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    Public ReadOnly Property TBL_Query As Bitmap
        Get
            Return New Bitmap(24, 24)
        End Get
    End Property

    ''' <summary>Tree image of sheet set subsets (16 x 16, the tree's image size).</summary>
    Public Function SheetSubsetIcon() As Bitmap
        Return New Bitmap(16, 16)
    End Function

    ''' <summary>
    ''' A transparent square icon built as .ico data (one 32-bit image), because Icon.FromHandle
    ''' with Bitmap.GetHicon is not available everywhere (Mono).
    ''' </summary>
    Private Function BlankIcon(ByVal size As Integer) As Icon
        Dim pixelBytes As Integer = size * size * 4
        Dim maskBytes As Integer = ((size + 31) \ 32) * 4 * size
        Dim ms As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(ms)
        ' ICONDIR: reserved, type 1 (icon), one image.
        w.Write(CShort(0)) : w.Write(CShort(1)) : w.Write(CShort(1))
        ' ICONDIRENTRY: width, height, colours, reserved, planes, bits, data size, data offset.
        w.Write(CByte(size)) : w.Write(CByte(size)) : w.Write(CByte(0)) : w.Write(CByte(0))
        w.Write(CShort(1)) : w.Write(CShort(32)) : w.Write(40 + pixelBytes + maskBytes) : w.Write(22)
        ' BITMAPINFOHEADER (height counts the colour and mask halves), then the zeroed pixels and mask.
        w.Write(40) : w.Write(size) : w.Write(size * 2) : w.Write(CShort(1)) : w.Write(CShort(32))
        w.Write(0) : w.Write(pixelBytes + maskBytes) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
        w.Write(New Byte(pixelBytes + maskBytes - 1) {})
        w.Flush()
        ms.Position = 0
        Return New Icon(ms)
    End Function

End Module
End Namespace
