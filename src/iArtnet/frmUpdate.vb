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
        ' The list names a package relative to its own folder on the update server.
        Dim Address As New Uri(New Uri("http://updates.example/iArt/"), Package.URL)
        Dim PackageFile As String = IO.Path.Combine(GetUpdatesPath(), "update" & IO.Path.GetFileName(Address.LocalPath))
        If IO.File.Exists(PackageFile) Then IO.File.Delete(PackageFile)
        Call New frmDownload().Download(Address.AbsoluteUri, PackageFile)
    End Sub
End Class
