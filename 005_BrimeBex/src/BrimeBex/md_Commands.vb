' Holds the JTBBATCHPUBLISH command and a few shared helpers. The shared fields frm and
' async_clsRun carry state between calls, so repeated calls to the one command drive the workflow.
' A pending batch run is advanced or finished. Otherwise a visible form is closed, or, after the
' version and license checks pass, a new modeless form is opened.
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports BrxApp = Autodesk.AutoCAD.ApplicationServices.Application

Namespace BrimeBex
Public Class md_Commands
    Public Const const_Licensed As String = "LICENSE-KEY-PLACEHOLDER"
    Private Shared frm As frmDSTPublish
    Public Shared async_clsRun As clsRun = Nothing

    ''' <summary>
    ''' Reads the host's version system variable and parses its first four characters with the
    ''' invariant culture. It returns True when that number does not exceed maxversion; for example,
    ''' a value beginning "24.2" parses to 24.2, which passes a limit of 25. A missing variable or
    ''' an unparsable prefix returns False.
    ''' </summary>
    Public Shared Function ValidCadVersion(ByVal maxversion As Double) As Boolean
        ValidCadVersion = False
        Dim oSysVar As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable(Resources.LabelStrings.VersionVariable)
        If Not oSysVar Is Nothing Then
            Dim version = oSysVar.ToString.Substring(0, 4)
            Dim dVersion As Double
            If Double.TryParse(version, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dVersion) Then
                If dVersion <= maxversion Then ValidCadVersion = True
            End If
        End If
    End Function
    <CommandMethod("JTBWPLUGINS", "JTBBATCHPUBLISH", CommandFlags.Session _
    )>
    Public Shared Sub PublishDST()
        If Not ValidCadVersion(25) Then
            MessageBox.Show(Resources.LabelStrings.UnsupportedVersion, Resources.LabelStrings.MessageCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' While a run is stored, each call either ends it, when async_done is set, or calls
        ' RunDwgNext. Ending it shows the form again, shows the log unless UI is suppressed, and
        ' clears the field. In both cases the form is not toggled.
        If Not async_clsRun Is Nothing Then
            If async_clsRun.async_done Then
                async_clsRun.RunEnds()
                frm.Show()
                If Not async_clsRun.mLogs Is Nothing AndAlso Not Toolbox.Commons1.suppressedUI Then
                    async_clsRun.mLogs.Show(My.Application.Info.ProductName & Resources.LabelStrings.LogTitleSuffix, False)
                End If
                async_clsRun = Nothing
            Else
                async_clsRun.RunDwgNext()
            End If
            Exit Sub
        End If
        ' A visible form is closed and the command ends, so a second call closes it. A hidden form
        ' is closed and replaced by a new one below.
        If Not frm Is Nothing Then
            If frm.Visible Then
                frm.Close()
                frm = Nothing
                Exit Sub
            Else
                frm.Close()
            End If
        End If
        ' Val reads the leading number of the product version variable, and any value below 21 is
        ' refused.
        If Val(BrxApp.GetSystemVariable(Resources.LabelStrings.ProductVersionVariable)) < 21 Then
            MessageBoxShow(Resources.LabelStrings.OutdatedVersion)
            Exit Sub
        End If
        ' The command continues only when the check returns exactly LicensedResult; any other
        ' result ends it here without a message.
        If Not AddInBridge.LicenseStartup.License.CheckLicenseOrTrial(False, 0, False) = Resources.LabelStrings.LicensedResult Then Exit Sub
        Try
            frm = New frmDSTPublish
            BrxApp.ShowModelessDialog(frm)
        Catch ex As System.Exception
            MessageBoxShow(Resources.LabelStrings.FormOpenError & ex.Message)
        End Try
    End Sub

    Public Shared Sub MessageBoxShow(ByVal msg As String)
        MessageBox.Show(msg, My.Application.Info.ProductName)
    End Sub
    ''' <summary>
    ''' Returns True when a FileInfo can be built from the path; the file doesn't have to exist.
    ''' Malformed, too long or unsupported paths make the constructor throw, and the message goes to
    ''' the command line when an editor is available. A Nothing path falls into the
    ''' ArgumentException branch, since ArgumentNullException derives from it.
    ''' </summary>
    Public Shared Function CheckValidFileName(ByVal filepath As String) As Boolean
        Dim fi As FileInfo = Nothing
        Try
            fi = New FileInfo(filepath)
        Catch ex As System.ArgumentException
            If Not Commons1.ThisEditor() Is Nothing Then Commons1.ThisEditor().WriteMessage(Resources.LabelStrings.InvalidFileName() & ex.Message)
        Catch ex As System.IO.PathTooLongException
            If Not Commons1.ThisEditor() Is Nothing Then Commons1.ThisEditor().WriteMessage(Resources.LabelStrings.InvalidFileName() & ex.Message)
        Catch ex As System.NotSupportedException
            If Not Commons1.ThisEditor() Is Nothing Then Commons1.ThisEditor().WriteMessage(Resources.LabelStrings.InvalidFileName() & ex.Message)
        Catch ex As System.Exception
            If Not Commons1.ThisEditor() Is Nothing Then Commons1.ThisEditor().WriteMessage(Resources.LabelStrings.InvalidFileName() & ex.Message)
        End Try
        Return Not fi Is Nothing
    End Function
End Class

End Namespace
