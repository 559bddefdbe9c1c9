' Stand-in for the outside unpacker that the updaters use. It hands on to SharpCompress, which
' opens any archive it knows (zip, rar, 7z, tar) by its content, not its name.
Imports SharpCompress.Archives
Imports SharpCompress.Common

Public Class Decompressor
    Private ReadOnly PackageFile As String

    Public Sub New(ByVal PackageFile As String)
        Me.PackageFile = PackageFile
    End Sub

    ''' <summary>
    ''' Unpacks every file with its folders into Folder, overwriting; False when it cannot.
    ''' </summary>
    Public Function UnPackAll(ByVal Folder As String) As Boolean
        Try
            Using Archive As IArchive = ArchiveFactory.Open(PackageFile)
                For Each Entry As IArchiveEntry In Archive.Entries
                    If Not Entry.IsDirectory Then Entry.WriteToDirectory(Folder, New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True})
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
