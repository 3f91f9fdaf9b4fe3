<Assembly: Autodesk.AutoCAD.Runtime.ExtensionApplication(GetType(AddInBridge.StartupMarker))>
Namespace AddInBridge
''' <summary>
''' The host creates it on load, as the assembly attribute above names it, and calls
''' Initialize; Terminate runs when the host unloads the add-in.
''' </summary>
Friend Class StartupMarker
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        BrimeBex.LoadSharedDlls.Patch(AppDomain.CurrentDomain, Reflection.Assembly.GetExecutingAssembly)
        LicenseStartup.Initialize()
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        LicenseStartup.Shutdown()
    End Sub
End Class
End Namespace
