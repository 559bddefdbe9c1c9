''' <summary>
''' A component on the update list, and where its package is downloaded from.
''' </summary>
Public Structure PackageType
    Public Name As String
    Public URL As String
End Structure

Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Downloads the package into the updates folder as an "update" file, where CheckUpdates and
    ''' the updater look for it.
    ''' </summary>
    Public Sub DownloadPackage(ByVal Package As PackageType)
        Dim PackageFile As String = IO.Path.Combine(GetUpdatesPath(), "update" & IO.Path.GetFileName(New Uri(Package.URL).LocalPath))
        If IO.File.Exists(PackageFile) Then IO.File.Delete(PackageFile)
        Call New frmDownload().Download(Package.URL, PackageFile)
    End Sub
End Class
