Option Compare Text
Option Explicit On

Imports iArt.Interfaces

Friend Module mdlUpdate

    ''' <summary>
    ''' Downloads the update list for the current license and also checks it. The reply passes only
    ''' if it contains both "Valid" and the license serial, in any case. If it fails, the form is
    ''' hidden, a license error is shown and the program shuts down, and Nothing is returned.
    ''' </summary>
    Private Function GetUpdatesFile(ByVal f As Form) As Byte()
        Dim url As String = "http://updates.example/iArt/iArtUpdates.php?" & _
                            "username=" & iArt.net.LicenseUsername & "&serial=" & _
                            iArt.net.LicenseSerial & "&id=" & iArt.net.GetCurrentID
        Dim cl As System.Net.WebClient = New System.Net.WebClient()
        GetUpdatesFile = Nothing

        Dim OK As Boolean
        Try
            ' If the download throws, the catch below leaves OK true, so no license error is shown
            ' and the function returns the Nothing set above.
            GetUpdatesFile = cl.DownloadData(url)
            Dim s As String = Text.Encoding.ASCII.GetString(GetUpdatesFile)

            If InStr(s, "Valid", vbTextCompare) > 0 And InStr(s, iArt.net.LicenseSerial, vbTextCompare) > 0 Then
                OK = True
            Else
                OK = False
            End If
        Catch ex As Exception
            OK = True
        End Try

        If OK = False Then
            GetUpdatesFile = Nothing
            f.Hide()
            MsgBox("Your license for iArt seems to be corrupt or invalid! Unfortunately iArt cannot be run with this license any longer." & vbNewLine & vbNewLine & _
                   "If you believe there is a problem, then please contact the developer of iArt.", MsgBoxStyle.Critical, "License Error")
            QuitProgram()
            Application.Exit()
        End If
    End Function

    Private Function CalcVersion(ByVal v As String) As Long
        Dim rv As Long
        Dim Parts() As String = v.Split(CChar("."))
        rv = 0
        For i As Integer = 0 To 3
            ' Each part of a version is at most 65535, so each gets 16 bits of its own.
            rv *= 65536
            If i < Parts.Length Then
                rv += Integer.Parse(Parts(i))
            End If
        Next
        Return rv
    End Function

    ''' <summary>
    ''' True only when v2 is strictly newer than v1; equal versions give False.
    ''' </summary>
    Private Function IsHigherVersion(ByVal v1 As String, ByVal v2 As String) As Boolean
        Return CalcVersion(v2) > CalcVersion(v1)
    End Function

    ''' <summary>
    ''' Field 1 is the offered version and field 2 the download URL. If the offer is not newer than
    ''' the running program, Name stays unset and ParseFile drops the entry.
    ''' </summary>
    Private Function ProcessMainProgram(ByVal l() As String) As PackageType
        Dim pt As PackageType = Nothing
        If IsHigherVersion(Application.ProductVersion.ToString, l(1)) = True Then
            pt.Name = "iArt Main Program"
            pt.URL = l(2)
        End If
        Return pt
    End Function

    ''' <summary>
    ''' Maps each installed plugin's name to its version, across both plugin interfaces.
    ''' Dictionary.Add throws if two plugins report the same name.
    ''' </summary>
    Private Function BuildPluginCache() As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        Dim plugins() As PluginServices.AvailablePlugin
        For Each InterfaceName As String In New String() {"iArt.Interfaces.ILyricsPlugin", "iArt.Interfaces.IPlugin"}
            plugins = PluginServices.FindPlugins(System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), InterfaceName)
            For Each ap As PluginServices.AvailablePlugin In plugins
                Dim Plugin As IBasicPlugin = CType(PluginServices.CreateInstance(ap), IBasicPlugin)
                d.Add(Plugin.Name, Plugin.GetVersion)
            Next
        Next
        Return d
    End Function

    Private Function ProcessPluginType(ByVal l() As String, ByVal pluginType As String) As PackageType
        ' The Static local is built on the first call only and reused on every later call, so
        ' plugins installed after that are not seen.
        Static d As Dictionary(Of String, String) = BuildPluginCache()
        Dim pt As PackageType = Nothing
        If d.ContainsKey(l(0)) = True Then
            If IsHigherVersion(d.Item(l(0)), l(1)) Then
                pt.Name = l(0)
                pt.URL = l(2)
            End If
        Else
            pt.Name = "New: " & l(0)
            pt.URL = l(2)
        End If
        Return pt
    End Function

    Private Function ProcessLine(ByVal l() As String) As PackageType
        If l(0) = "iArtProgram" Then
            Return ProcessMainProgram(l)
        Else
            Return ProcessPluginType(l, "")
        End If
    End Function

    ''' <summary>
    ''' Empty lines and lines starting with "//" are skipped. Every other line is split on ':' into
    ''' name, version and URL. Lines with fewer than three fields are ignored, as are entries whose
    ''' name comes back empty.
    ''' </summary>
    Private Function ParseFile(ByVal f() As String) As List(Of PackageType)
        Dim PackageList As New List(Of PackageType)
        For i As Integer = 0 To f.Length - 1
            Dim s As String = f(i)
            If s = "" Then

            ElseIf s.StartsWith("//") Then

            Else
                Dim c() As String = s.Split(CChar(":"))
                If c.Length >= 3 Then
                    Dim p As PackageType = ProcessLine(c)
                    If p.Name <> "" Then
                        PackageList.Add(p)
                    End If
                End If
            End If
        Next
        Return PackageList
    End Function

    ''' <summary>
    ''' When NoNewMessage is True, a wait cursor is shown and a "no updates" message appears if
    ''' nothing is found. When it is False, both are suppressed.
    ''' </summary>
    Public Sub CheckUpdates(ByVal f As Form, Optional ByVal NoNewMessage As Boolean = True)
        If NoNewMessage Then f.Cursor = Cursors.WaitCursor
        Try
            Dim bData() As Byte = GetUpdatesFile(f)
            ' Removing CR before splitting on LF lets CRLF and LF replies split the same way.
            Dim d() As String = Split(Text.Encoding.ASCII.GetString(bData).Replace(Chr(13), ""), Chr(10))
            Dim Packages As List(Of PackageType) = ParseFile(d)
            Try
                ' Leftover files starting with "update" in the startup folder are deleted before
                ' new downloads. Any failure is ignored.
                If Dir$(System.IO.Path.Combine(Application.StartupPath, "update") & "*") <> "" Then
                    Kill(System.IO.Path.Combine(Application.StartupPath, "update") & "*")
                End If
            Catch
            End Try

            Dim m As String = ("Some components of iArt 3 have been updated. Here is a list showing the new components: ")
            For Each p As PackageType In Packages
                m &= vbNewLine & vbTab & p.Name
            Next
            m &= vbNewLine & "Would you like to update those components?"

            If Packages.Count > 0 Then
                If MessageBox.Show(m, "Updates available", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    For Each Package As PackageType In Packages
                        Dim fmu As New frmUpdate
                        fmu.DownloadPackage(Package)
                        fmu = Nothing
                    Next
                    ' After the downloads, the program closes and runs the updater only if a file
                    ' starting with "update" now exists in the updates path.
                    If Dir$(IO.Path.Combine(GetUpdatesPath(), "update") & "*") = "" Then

                    Else
                        MsgBox("iArt will now close as it has to update itself.", MsgBoxStyle.Information, "Updating iArt")
                        RunUpdater()
                        QuitProgram()
                    End If
                    ' Exit Sub still runs the Finally block, so the cursor is restored.
                    Exit Sub
                End If
            Else
                If NoNewMessage Then
                    MessageBox.Show("There are no current updates available. Please check again later.", "No Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As System.Net.WebException
            MsgBox("iArt was unable to download some required information. Please make sure your internet connection is configured properly.", MsgBoxStyle.Critical, "Web Error")
        Catch ex As Exception
            ErrorLog("Error " & ex.ToString)
        Finally
            If NoNewMessage Then f.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Starts a temp copy of the updater, whose name includes the current minute, and passes it the
    ''' startup path. If the copy or the start fails, the original updater in the startup folder is
    ''' run instead.
    ''' </summary>
    Public Sub RunUpdater()
        Dim strFilePath As String = IO.Path.Combine(Application.StartupPath, "iArtupdater2.exe")
        Dim strTempFilePath As String = IO.Path.Combine(IO.Path.GetTempPath, "iArtUpdater2-" & Now.Minute.ToString & ".exe")
        Try
            IO.File.Copy(strFilePath, strTempFilePath, True)
            Process.Start(strTempFilePath, Application.StartupPath)
        Catch ex As Exception
            Process.Start(strFilePath, Application.StartupPath)
        End Try
    End Sub

End Module
