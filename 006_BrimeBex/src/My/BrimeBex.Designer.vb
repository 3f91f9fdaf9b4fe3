Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Configuration
Imports System.Diagnostics
Imports System.Drawing
Imports System.Resources
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Namespace My
<GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.9.0.0")>
<EditorBrowsable(EditorBrowsableState.Advanced)>
NotInheritable Partial Friend Class MySettings
    Inherits ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(SettingsBase.Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("")> _
    Public Property MainForm2Text() As String
        Get
            Return CType(Me("MainForm2Text"), String)
        End Get
        Set

            Me("MainForm2Text") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("")> _
    Public Property SavedFormulas() As String
        Get
            Return CType(Me("SavedFormulas"), String)
        End Get
        Set

            Me("SavedFormulas") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("")> _
    Public Property OutputFolders() As String
        Get
            Return CType(Me("OutputFolders"), String)
        End Get
        Set

            Me("OutputFolders") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("")> _
    Public Property DrawingPathForPageSetup() As String
        Get
            Return CType(Me("DrawingPathForPageSetup"), String)
        End Get
        Set

            Me("DrawingPathForPageSetup") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("False")> _
    Public Property Maximized() As Boolean
        Get
            Return CType(Me("Maximized"), Boolean)
        End Get
        Set

            Me("Maximized") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("True")> _
    Public Property NullPDFSHX() As Boolean
        Get
            Return CType(Me("NullPDFSHX"), Boolean)
        End Get
        Set

            Me("NullPDFSHX") = value
        End Set
    End Property

    <UserScopedSettingAttribute(), _
     DebuggerNonUserCodeAttribute(), _
     DefaultSettingValueAttribute("True")> _
    Public Property StartUpNewSession() As Boolean
        Get
            Return CType(Me("StartUpNewSession"), Boolean)
        End Get
        Set

            Me("StartUpNewSession") = value
        End Set
    End Property
End Class

End Namespace

Namespace My
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.BrimeBex.My.MySettings
        Get
            Return Global.BrimeBex.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module ImageResources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property Manager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BrimeBex.Resources", GetType(ImageResources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Friend ReadOnly Property Image24() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("24", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CheckUnchecked() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Check 0", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CheckChecked() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Check 1", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CurrentFolderImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("current folder", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property DeleteImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Delete", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property DocumentImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Document", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property AppIcon() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = Manager.GetObject("Icon", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Friend ReadOnly Property SheetSetPublishImage32() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("FENROTOR Sheet Set Publish - 32", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property LispFileImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Lisp file", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property OpenFileImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("OpenFile", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PlusImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Plus", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property RecordNewImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("RecordNew", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Save", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAsImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("SaveAs", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property TitleblockImage() As Global.System.Drawing.Bitmap
        Get
            Dim obj As Object = Manager.GetObject("Titleblock", resourceCulture)
            Return CType(obj,Global.System.Drawing.Bitmap)
        End Get
    End Property
End Module
