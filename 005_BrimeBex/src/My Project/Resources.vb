Option Strict On
Option Explicit On

' BrimeBex.My, not the global My: 005's readers (clsRun) are inside Namespace BrimeBex, where "My"
' binds to BrimeBex.My as soon as that namespace exists (006 declares its My.Settings there).
Namespace Global.BrimeBex.My.Resources

    ''' <summary>
    ''' The log texts of a foreground publish run (clsRun), in the style of VB's generated
    ''' My.Resources, with the texts inline.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        ''' <summary>Title of the log window.</summary>
        Friend ReadOnly Property MSG7 As String
            Get
                Return "Batch Publish log"
            End Get
        End Property

        ''' <summary>Description of the log window.</summary>
        Friend ReadOnly Property MSG6 As String
            Get
                Return "Drawings, sheets and PDF files of the last publish"
            End Get
        End Property

        ''' <summary>Name of the first log entry, which lists the drawings processed.</summary>
        Friend ReadOnly Property MSG10 As String
            Get
                Return "Drawings"
            End Get
        End Property

        ''' <summary>Followed by the drawing path.</summary>
        Friend ReadOnly Property MSG2 As String
            Get
                Return "Processing: "
            End Get
        End Property

        ''' <summary>Divider line; also put before an error message.</summary>
        Friend ReadOnly Property MSG4 As String
            Get
                Return "---------- "
            End Get
        End Property

        ''' <summary>Status after the error count.</summary>
        Friend ReadOnly Property MSG5 As String
            Get
                Return " error(s)"
            End Get
        End Property

        Friend ReadOnly Property MSGCAN As String
            Get
                Return "Cancelled by the user."
            End Get
        End Property

        ''' <summary>Followed by an exception message.</summary>
        Friend ReadOnly Property MSG8 As String
            Get
                Return "Error: "
            End Get
        End Property

        ''' <summary>Followed by the layout name.</summary>
        Friend ReadOnly Property MSG18 As String
            Get
                Return "Layout not found: "
            End Get
        End Property

        ''' <summary>Followed by the output folder.</summary>
        Friend ReadOnly Property MSG19 As String
            Get
                Return "Output folder: "
            End Get
        End Property

        ''' <summary>Followed by the file name.</summary>
        Friend ReadOnly Property MSG20 As String
            Get
                Return "Invalid output file name: "
            End Get
        End Property

        Friend ReadOnly Property MSG21 As String
            Get
                Return "The layout was not plotted."
            End Get
        End Property

        ''' <summary>Followed by the merged PDF path.</summary>
        Friend ReadOnly Property MSG16 As String
            Get
                Return "PDF file: "
            End Get
        End Property

        Friend ReadOnly Property MSG17 As String
            Get
                Return "Merging these PDF files:"
            End Get
        End Property

        ''' <summary>Put before each merged file.</summary>
        Friend ReadOnly Property MSG14 As String
            Get
                Return "  + "
            End Get
        End Property

        Friend ReadOnly Property MSG22 As String
            Get
                Return "No PDF file to merge."
            End Get
        End Property

        ''' <summary>Followed by the only file of a group, which is renamed rather than merged.</summary>
        Friend ReadOnly Property MSG23 As String
            Get
                Return "Single PDF file, renamed: "
            End Get
        End Property

        Friend ReadOnly Property MSG24 As String
            Get
                Return "The existing PDF file is replaced."
            End Get
        End Property

        ''' <summary>Followed by an exception message.</summary>
        Friend ReadOnly Property MSG25 As String
            Get
                Return "The PDF file could not be renamed: "
            End Get
        End Property

        ''' <summary>Bookmark name of a page without a name, followed by the page index.</summary>
        Friend ReadOnly Property MSG26 As String
            Get
                Return "Page "
            End Get
        End Property

        ''' <summary>
        ''' Separates the order number from the PDF path in the merge lists. Exactly one character
        ''' (clsRun cuts at IndexOf + 1), and one that is neither a digit nor valid in a path.
        ''' </summary>
        Friend ReadOnly Property MSG27 As String
            Get
                Return "|"
            End Get
        End Property

    End Module
End Namespace
