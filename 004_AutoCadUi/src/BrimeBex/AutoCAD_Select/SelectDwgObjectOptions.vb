' Holds the settings that the drawing selection form reads on Load to set its title, visible rows,
' tree contents and how the selection is collected.
Namespace BrimeBex.AutoCAD_Select
Public Structure SelectDwgObjectOptions
    Public FolderPath As String
    Public ObjectTypeName As String
    Public ObjectNameWildCard As String
    Public MultiSelect As Boolean
    Public NoSubFolder As Boolean
    Public NoEmptyFolder As Boolean
    Public OpenDrawingLater As Boolean
    Public NoBrowseOtherFolder As Boolean
    Public NoEditWildcard As Boolean
    Public NoDuplication As Boolean
    Public ObjectImageKey As String
End Structure
End Namespace
