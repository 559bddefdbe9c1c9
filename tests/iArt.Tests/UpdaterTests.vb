Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Each updater runs as its own process, on folders made for the test, and restarts a stand-in
''' iArt.net.exe that only notes that it was started.
''' </summary>
Public Class UpdaterTests
    Private Sub LayPackage(ByVal PackageFile As String)
        Dim Content As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(Content, "plugins"))
        File.WriteAllText(Path.Combine(Content, "plugins", "new.txt"), "new plug-in")
        ZipFile.CreateFromDirectory(Content, PackageFile)
    End Sub

    Private Sub LayProgram(ByVal Folder As String)
        Dim Program As String = Path.Combine(Folder, "iArt.net.exe")
        File.WriteAllText(Program, "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/started""" & vbLf)
        Process.Start("chmod", "+x """ & Program & """").WaitForExit()
    End Sub

    Private Sub RunUpdater(ByVal Updater As String, ByVal Arguments As String, ByVal Home As String)
        Dim Start As New ProcessStartInfo(Updater, Arguments) With {.UseShellExecute = False}
        Start.EnvironmentVariables("HOME") = Home
        Start.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(Home, ".local", "share")
        Using Run As Process = Process.Start(Start)
            Assert.True(Run.WaitForExit(60000), "the updater did not finish")
        End Using
    End Sub

    Private Sub AssertUpdatedAndStarted(ByVal Folder As String)
        Assert.Equal("new plug-in", File.ReadAllText(Path.Combine(Folder, "plugins", "new.txt")))
        For Wait As Integer = 1 To 50
            If File.Exists(Path.Combine(Folder, "started")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Path.Combine(Folder, "started")), "iArt.net was not started again")
    End Sub

    <Fact>
    Public Sub Updater2UnpacksTheUpdatesFolderIntoTheNamedFolderAndRestartsIt()
        Dim Home As String = NewFolder()
        Dim Updates As String = Path.Combine(Home, ".local", "share", "iArt", "iArt", "Updates")
        Directory.CreateDirectory(Updates)
        LayPackage(Path.Combine(Updates, "updateLyricWiki.rar"))
        Dim IArtFolder As String = NewFolder()
        LayProgram(IArtFolder)

        RunUpdater(Path.Combine(RepoBin, "iArtupdater2.exe"), IArtFolder, Home)

        Assert.Empty(Directory.GetFiles(Updates))
        AssertUpdatedAndStarted(IArtFolder)
    End Sub

    <Fact>
    Public Sub OldUpdaterUnpacksThePackagesBesideItAndRestartsIt()
        Dim Folder As String = NewFolder()
        For Each Needed As String In Directory.GetFiles(RepoBin, "*.dll").Concat({Path.Combine(RepoBin, "iArtUpdater.exe")})
            File.Copy(Needed, Path.Combine(Folder, Path.GetFileName(Needed)))
        Next
        LayPackage(Path.Combine(Folder, "update1.rar"))
        LayProgram(Folder)

        RunUpdater(Path.Combine(Folder, "iArtUpdater.exe"), "", NewFolder())

        Assert.False(File.Exists(Path.Combine(Folder, "update1.rar")))
        AssertUpdatedAndStarted(Folder)
    End Sub
End Class
