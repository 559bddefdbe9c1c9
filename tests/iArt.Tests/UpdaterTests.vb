Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Each updater runs as its own process, on folders made for the test, and restarts a stand-in
''' iArt.net.exe that only notes that it was started.
''' </summary>
Public Class UpdaterTests
    ''' <summary>
    ''' The archive is a zip holding plugins/new.txt with the text "new plug-in"; the .rar names the
    ''' tests give it are only names. AssertUpdatedAndStarted checks for that exact file and text
    ''' afterwards.
    ''' </summary>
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

    ''' <summary>
    ''' Runs the updater; a dialog named by its title is answered by pressing its OK button, as a
    ''' user does.
    ''' </summary>
    Private Sub RunUpdater(ByVal Updater As String, ByVal Arguments As String, ByVal Home As String, Optional ByVal Dialog As String = Nothing)
        ' UseShellExecute must be False for EnvironmentVariables to apply. HOME and XDG_DATA_HOME
        ' point the updater's per-user folders into the test's own folder.
        Dim Start As New ProcessStartInfo(Updater, Arguments) With {.UseShellExecute = False}
        Start.EnvironmentVariables("HOME") = Home
        Start.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(Home, ".local", "share")
        Using Run As Process = Process.Start(Start)
            If Dialog IsNot Nothing Then
                ' xdotool waits for a window with that title, activates it and presses space on
                ' its focused button. The 30-second limit keeps a missing dialog from hanging the
                ' test. The updater is only awaited once the dialog has been answered.
                Using Answer As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name """ & Dialog & """ windowactivate --sync key space") With {.UseShellExecute = False})
                    Dim Shown As Boolean = Answer.WaitForExit(30000)
                    If Not Shown Then Answer.Kill()
                    Assert.True(Shown, Dialog & " was not shown")
                End Using
            End If
            Assert.True(Run.WaitForExit(60000), "the updater did not finish")
        End Using
    End Sub

    Private Sub AssertUpdatedAndStarted(ByVal Folder As String)
        Assert.Equal("new plug-in", File.ReadAllText(Path.Combine(Folder, "plugins", "new.txt")))
        ' The restarted script may run after the updater has exited, so the marker is polled up to
        ' 50 times at 100 ms (about 5 seconds) before the final check.
        For Wait As Integer = 1 To 50
            If File.Exists(Path.Combine(Folder, "started")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Path.Combine(Folder, "started")), "iArt.net was not started again")
    End Sub

    <Fact>
    Public Sub Updater2UnpacksTheUpdatesFolderIntoTheNamedFolderAndRestartsIt()
        Dim Home As String = NewFolder()
        ' This is the Updates folder under the XDG_DATA_HOME that RunUpdater sets.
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
        ' The old updater looks for packages in its own folder, so it is copied there together
        ' with every dll from bin.
        For Each Needed As String In Directory.GetFiles(RepoBin, "*.dll").Concat({Path.Combine(RepoBin, "iArtUpdater.exe")})
            File.Copy(Needed, Path.Combine(Folder, Path.GetFileName(Needed)))
        Next
        LayPackage(Path.Combine(Folder, "update1.rar"))
        LayProgram(Folder)

        RunUpdater(Path.Combine(Folder, "iArtUpdater.exe"), "", NewFolder())

        Assert.False(File.Exists(Path.Combine(Folder, "update1.rar")))
        AssertUpdatedAndStarted(Folder)

        ' A package that cannot be unpacked is reported and kept, and iArt.net is started all the same.
        File.Delete(Path.Combine(Folder, "started"))
        File.WriteAllText(Path.Combine(Folder, "update2.rar"), "not an archive")
        RunUpdater(Path.Combine(Folder, "iArtUpdater.exe"), "", NewFolder(), "iArt Update Error")
        Assert.True(File.Exists(Path.Combine(Folder, "update2.rar")))
        AssertUpdatedAndStarted(Folder)
    End Sub
End Class
