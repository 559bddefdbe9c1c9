Imports iTunesLib
Imports iArt.Interfaces.CommonFunctions

''' <summary>
''' What the whole program shares: its folder and logs, the iTunes library and the chosen track,
''' the registration data and the way out.
''' </summary>
Public Module mdlMain
    Public CurrentPlaylist As IITLibraryPlaylist
    Public CurrentTrack As IITTrack
    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' The program's folder, where iArt.net.exe lies, ending in a separator.
    ''' </summary>
    Public Function GetMyPath() As String
        Return IO.Path.GetDirectoryName(GetType(mdlMain).Assembly.Location) & IO.Path.DirectorySeparatorChar
    End Function

    Public Sub LogNow(ByVal Text As String)
        WriteLog("iArt.log", Text)
    End Sub

    Public Sub ErrorLog(ByVal Text As String)
        WriteLog("iArtErrors.log", Text)
    End Sub

    Public Sub ErrorLog(ByVal Ex As Exception)
        ErrorLog(Ex.ToString)
    End Sub

    Private Sub WriteLog(ByVal LogFile As String, ByVal Text As String)
        SyncLock LogLock
            IO.File.AppendAllText(GetMyPath() & LogFile, Now.ToString("s") & " " & Text & vbNewLine)
        End SyncLock
    End Sub

    Public Sub UsesIncrease()
        My.Settings.Uses += 1
    End Sub

    ''' <summary>
    ''' Named the way clsiTunesXML names a track's artist, so that the albums it lists match their
    ''' tracks.
    ''' </summary>
    Public Function GetTrackArtist(ByVal Track As IITTrack) As String
        If Track.Compilation Then Return "Compilation"
        If Track.Artist = "" Then Return "[Unknown Artist]"
        Return Track.Artist
    End Function

    Public Function GetTrackAlbum(ByVal Track As IITTrack) As String
        Return If(Track.Album, "")
    End Function

    Public Sub QuitProgram()
        My.Settings.Save()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The folder where the updater looks for downloaded packages.
    ''' </summary>
    Public Function GetUpdatesPath() As String
        Dim UpdatesPath As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(Application.LocalUserAppDataPath))
        UpdatesPath = IO.Path.Combine(UpdatesPath, "iArt", "Updates")
        IO.Directory.CreateDirectory(UpdatesPath)
        Return UpdatesPath
    End Function

    Public ReadOnly Property LicenseUsername() As String
        Get
            Return GetSetting("iArt", "Registration", "Username", "")
        End Get
    End Property

    Public ReadOnly Property LicenseSerial() As String
        Get
            Return GetSetting("iArt", "Registration", "Serial", "")
        End Get
    End Property

    Public Function GetCurrentID() As String
        Return MakeMD5(Environment.MachineName & Environment.UserName)
    End Function
End Module
