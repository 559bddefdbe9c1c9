Imports GLyrics.Plugin

Public Class LibraryTests
    <Fact>
    Public Sub EachLyricsFilterCutsTheLyricsOutOfItsSitesPage()
        UseWebStandIn()
        Dim Pages As New Dictionary(Of AdvLyrics, String) From {
            {New FilterAskLyrics, "http://www.asklyrics.com/display/mara-quinn/rooftops/103.htm"},
            {New FilterLyricsFreak, "http://www.lyricsfreak.com/m/mara+quinn/rooftops_103.html"},
            {New FilterLyricsMode, "http://www.lyricsmode.com/lyrics/m/mara_quinn/rooftops_103.html"},
            {New FilterMetroLyrics, "http://www.metrolyrics.com/lyrics/103/Mara-Quinn/Rooftops"}}
        For Each Page As KeyValuePair(Of AdvLyrics, String) In Pages
            Dim Lyrics As String = Page.Key.GetLyricsInPage(Page.Value)
            Assert.StartsWith("up on the rooftops, the city hums<br", Lyrics)
            Assert.Contains("the sky is wide", Lyrics)
        Next
        Assert.Contains("i'd wait for you", New FilterLyricsFreak().GetLyricsInPage(Pages.Values(1)))
        ' The MetroLyrics text keeps a line feed after each <br>, along with accented letters and
        ' the curly apostrophe.
        Assert.Contains("hums<br>" & vbLf & "i'd wait", New FilterMetroLyrics().GetLyricsInPage(Pages.Values(3)))
        Assert.StartsWith("un café noir, the rain won’t stop", New FilterMetroLyrics().GetLyricsInPage("http://www.metrolyrics.com/lyrics/105/Lena-and-the-Lanterns/Paris-Rain"))
    End Sub

    <Fact>
    Public Sub GoogleOptionsLoadDefaultsBringValuesIntoRangeAndSave()
        ' Deleting the four saved values makes the form load its defaults. DeleteSetting throws
        ' ArgumentException for a value that is not there, and that is ignored.
        For Each Name As String In {"SquareOnly", "SquareValue", "MinWidth", "MinHeight"}
            Try
                DeleteSetting("iArt", "Amazon", Name)
            Catch ex As ArgumentException
            End Try
        Next
        Dim Loaded As String = ""
        ' The second lambda gets the options form while it is shown. It records what the form
        ' loaded, then enters out-of-range values and saves.
        WithDialogs(Sub() Call New GooglePlugin.frmOptions().ShowDialog(),
            Sub(Dialog)
                Dim Options As GooglePlugin.frmOptions = CType(Dialog, GooglePlugin.frmOptions)
                Loaded = Options.chkSquareArt.Checked & " " & Options.txtSquareVal.Text & " " & Options.txtMinWidth.Text & " " & Options.txtMinHeight.Text
                Options.chkSquareArt.Checked = False
                Options.txtSquareVal.Text = "150"
                Options.txtMinWidth.Text = "-3"
                Options.txtMinHeight.Text = "2000"
                ' Validation brings each box into range before saving: 150 becomes 100, -3 becomes
                ' 0 and 2000 becomes 1000.
                Options.ValidateChildren()
                Options.BtnSave.PerformClick()
            End Sub)
        Assert.Equal("True 90 100 100", Loaded)
        ' The values are stored under the Amazon section, even though the form belongs to the
        ' Google plug-in.
        Assert.Equal({"False", "100", "0", "1000"}, {"SquareOnly", "SquareValue", "MinWidth", "MinHeight"}.Select(Function(n) GetSetting("iArt", "Amazon", n)))
    End Sub
End Class
