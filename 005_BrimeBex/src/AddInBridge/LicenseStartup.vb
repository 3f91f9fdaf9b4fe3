' Startup work for the add-in. Initialize first activates each helper library with the activation
' key and builds the shared License from a set of options. Only when a document is active does it
' then write a loaded message, naming the product, version and company, to the command line. The
' command code in md_Commands checks License before it opens the publish form, so Initialize must
' run first.
Imports System.Reflection

Namespace AddInBridge
Friend Class LicenseStartup
    ''' <summary>
    ''' Stays Nothing until Initialize runs. PublishDST calls CheckLicenseOrTrial on it directly.
    ''' </summary>
    Public Shared License As FENROTOR_World.License
    Public Shared Sub Initialize()
        ActivateLibraries()
        If Not BrimeBex.Commons1.ThisDocument() Is Nothing Then WriteStartupMessage()
    End Sub

    Public Shared Sub Shutdown()
    End Sub
    Private Shared Sub WriteStartupMessage()
        ' Builds the message from resource pieces placed around the assembly details.
        ' GetAssemblyInfo creates a new AssemblyInfo on each of its three calls.
        BrimeBex.Commons1.ThisEditor().WriteMessage(Resources.LabelStrings.LoadedMessagePrefix &
         GetAssemblyInfo().ProductName & Resources.LabelStrings.VersionSeparator _
        & GetAssemblyInfo().Version.ToString & Resources.LabelStrings.CompanySeparator &
         GetAssemblyInfo().CompanyName & Resources.LabelStrings.LoadedMessageSuffix)
    End Sub
    Private Shared Sub ActivateLibraries()
        BrimeBex.Commons1.Activate(Resources.LabelStrings.ActivationKey)
        BrimeBex.Commons2.Activate(Resources.LabelStrings.ActivationKey)
        Toolbox.Commons1.Activate(Resources.LabelStrings.ActivationKey)
        Toolbox.Commons2.Activate(Resources.LabelStrings.ActivationKey)
        BrimeBex.Plot.Activate(Resources.LabelStrings.ActivationKey)
        BrimeBex.dgvAttributesSpreadsheet.Activate(Resources.LabelStrings.ActivationKey)

        ' These two libraries also receive the product name taken from the application info.
        AutoCAD_SheetSet.SheetSet.Activate(Resources.LabelStrings.ActivationKey, My.Application.Info.ProductName)
        BrimeBex.AutoCAD_Select.Commons.Activate(Resources.LabelStrings.ActivationKey, My.Application.Info.ProductName)
        BrimeBex.dgvAttributesSpreadsheet.Activate(Resources.LabelStrings.ActivationKey)

        ' The options give the add-in folder, the product name and version, the host's COM
        ' application object and the trial settings. NewLicense combines them with the activation
        ' key.
        Dim ops As New FENROTOR_World.LicenseOptions
        ops.AppPath = My.Application.Info.DirectoryPath
        ops.iCode = Resources.LabelStrings.LicenseCode
        ops.ProductName = GetAssemblyInfo().ProductName
        ops.ProductVersion = GetAssemblyInfo().Version

        ops.AcadAppCOM = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        ops.SpecialKey = Resources.LabelStrings.LicenseSpecialKey
        ops.TrialMode = FENROTOR_World.License.TrialMode.ONLY_ONE_DAY
        ops.TrialLimit = 30

        License = FENROTOR_World.License.NewLicense(ops, Resources.LabelStrings.ActivationKey)
    End Sub

    Friend Shared Function GetAssemblyInfo() As _
      Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        ' Reads the details from the executing assembly, which is this add-in, not the host.
        Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(
         Assembly.GetExecutingAssembly)
    End Function
End Class
End Namespace
