Imports System.IO
Imports System.Net

''' <summary>
''' What the tests share: the repository's bin folder, the web stand-in as the web proxy, a
''' library export in a music folder made for the test, and a closer for the dialogs that a job
''' opens.
''' </summary>
Public Module TestSupport
    Public ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))
    Public ReadOnly RepoBin As String = Path.Combine(RepoRoot, "bin")
    Private WebPort As Integer
    Private ReadOnly WinFormsStarted As Boolean = StartWinForms()
    Private WebServer As Process

    ''' <summary>
    ''' Mono's WinForms posts the quit of Application.Exit (which iArt.net's QuitProgram calls) to
    ''' the thread that first used it. Started here on a thread of its own, no test's dialog gets it.
    ''' </summary>
    Private Function StartWinForms() As Boolean
        Dim Starter As New Threading.Thread(Sub() Application.DoEvents())
        Starter.Start()
        Starter.Join()
        Return True
    End Function

    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "iArtTest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Starts the web stand-in once and makes it the proxy of every web call of this process.
    ''' </summary>
    Public Sub UseWebStandIn()
        If WebServer Is Nothing Then
            Dim FreePort As New Sockets.TcpListener(IPAddress.Loopback, 0)
            FreePort.Start()
            WebPort = CType(FreePort.LocalEndpoint, IPEndPoint).Port
            FreePort.Stop()
            ' The shell ends the stand-in when this process ends and so closes its input.
            Dim Command As String = "mono '" & Path.Combine(RepoBin, "WebStandIn.exe") & "' " & WebPort & " & read Line; kill $!"
            WebServer = Process.Start(New ProcessStartInfo("sh", "-c """ & Command & """") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            WebServer.StandardOutput.ReadLine()
        End If
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & WebPort)
    End Sub

    ''' <summary>
    ''' Lays the export where the iTunes stand-in and clsiTunesXML look for it, and gives its folder.
    ''' </summary>
    Public Function UseLibrary(Optional ByVal Export As String = Nothing) As String
        Dim Music As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(Music, "iTunes"))
        Dim ExportFile As String = Path.Combine(Music, "iTunes", "iTunes Music Library.xml")
        If Export Is Nothing Then
            File.Copy(Path.Combine(RepoRoot, "sample", "iTunes", "iTunes Music Library.xml"), ExportFile)
        Else
            File.WriteAllText(ExportFile, Export)
        End If
        Environment.SetEnvironmentVariable("XDG_MUSIC_DIR", Music)
        Return Music
    End Function

    ''' <summary>
    ''' The tracks of the iTunes stand-in whose album holds the text.
    ''' </summary>
    Public Function Tracks(ByVal Album As String) As List(Of iTunesLib.IITTrack)
        Return iArt.net.CurrentPlaylist.Search(Album, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldAlbums).ToList()
    End Function

    ''' <summary>
    ''' Runs Job; each dialog that it opens is handed to Answer (when given), then closed. Gives
    ''' back each dialog's title and texts.
    ''' </summary>
    Public Function WithDialogs(ByVal Job As Action, Optional ByVal Answer As Action(Of Form) = Nothing) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Before As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim Watcher As New Timer With {.Interval = 300}
        AddHandler Watcher.Tick,
            Sub()
                For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Before.Contains(Dialog) Or Not Dialog.Visible Then Continue For
                    Before.Add(Dialog)
                    Seen.Add(Dialog.Text & ": " & String.Join(" ", Dialog.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                    Try
                        If Answer IsNot Nothing Then Answer(Dialog)
                    Catch ex As Exception
                        Seen.Add(ex.ToString)
                    End Try
                    If Not Dialog.IsDisposed Then Dialog.Close()
                Next
            End Sub
        Watcher.Start()
        Try
            Job()
        Finally
            Watcher.Dispose()
        End Try
        Return Seen
    End Function
End Module
