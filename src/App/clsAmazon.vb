' Implements the iArt plugin contract as an album search against the Amazon ItemSearch web
' service. GetSongDetails drives everything: for each result page it fills a parameter dictionary,
' and GetQueryString sorts and RFC 3986-encodes it. GetQueryString also signs the canonical
' request through CreateSignature and returns the URL to fetch. The XML reply is walked into the
' caller's ByRef Albums array, page by page, stopping at the reported page count or at page ten.
' The host suffix and the large-art preference are read through GenOptions, and any failure
' replaces Albums with a single entry whose Name carries the error text.
Imports iArt.Interfaces
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.CommonFunctions
Imports System.Math
Imports System.Security.Cryptography
Imports System.Text


Public Class clsAmazon
    Implements iArt.Interfaces.IPlugin
    ''' <summary>
    ''' Read only by GetErrorDetails, and only for error number 99.
    ''' </summary>
    Dim CustomError As String

    Public Function GetVersion() As String Implements iArt.Interfaces.IPlugin.GetVersion
        Return "1.5.2.1"
    End Function

    Public ReadOnly Property Name() As String Implements iArt.Interfaces.IPlugin.Name
        Get
            Return "Amazon Search Version 2"
        End Get
    End Property

    ''' <summary>
    ''' InStr does a case-insensitive substring match, so "3.5" and "13.5.1" both count as
    ''' compatible. When there is no match, the function reaches its end without a Return and yields
    ''' the Boolean default, False.
    ''' </summary>
    Public Function GetCompatibility(ByVal Version As String) As Boolean Implements iArt.Interfaces.IPlugin.GetCompatibility
        If InStr(Version, "3.5", CompareMethod.Text) Then
            Return True
        Else
        End If
    End Function

    ''' <summary>
    ''' Only code 99 with a non-empty CustomError returns text of its own. Every other code, or 99
    ''' with an empty CustomError, gives "Undefined".
    ''' </summary>
    Public Function GetErrorDetails(ByVal ErrorNum As Integer) As String Implements iArt.Interfaces.IPlugin.GetErrorDetails
        If ErrorNum = 99 And CustomError <> "" Then
            Return CustomError
        Else
            Return "Undefined"
        End If
    End Function

    ' Character set taken from RFC 3986.
    Private Shared UriRfc3986CharsToEscape() As String = _
        {"!", "*", "'", "(", ")"}

    ''' <summary>
    ''' Escapes in two passes. Uri.EscapeDataString runs first, then any of the five characters in
    ''' UriRfc3986CharsToEscape still left literal are replaced with their %XX form. A character the
    ''' first pass already escaped is no longer present, so its Replace does nothing.
    ''' </summary>
    Private Function EscapeUriDataStringRfc3986(ByVal v As String) As String
        ' Start with RFC 2396 escaping by calling the .NET method.
        Dim escaped As New System.Text.StringBuilder(Uri.EscapeDataString(v))

        ' Upgrade the escaping to RFC 3986, if necessary.
        For i As Integer = 0 To UriRfc3986CharsToEscape.Length - 1
            ' Uri.HexEscape gives the percent form of a single character, so "(" becomes "%28" and
            ' "*" becomes "%2A".
            escaped.Replace(UriRfc3986CharsToEscape(i), Uri.HexEscape(CChar(UriRfc3986CharsToEscape(i))))
        Next

        ' Returned escaped string.
        Return escaped.ToString()
    End Function

    Private Function URLEncode(ByVal s As String) As String
        ' UrlEncode the given string per RFC 3986. Amazon Web services expects
        ' this kind of encoding
        Return EscapeUriDataStringRfc3986(s)
    End Function

    ''' <summary>
    ''' Computes an HMAC-SHA256 of the UTF-8 bytes of strToSign, keyed with the UTF-8 bytes of the
    ''' key string, and returns it Base64-encoded. KeyedHashAlgorithm.Create resolves the
    ''' upper-cased name "HMACSHA256" to that algorithm.
    ''' </summary>
    Private Function CreateSignature(ByVal strToSign As String) As String
        ' Define constants
        Dim algorithm As String = "HmacSHA256".ToUpper()
        Dim key As String = "YOUR_AWS_SECRET_KEY"

        ' Ensure the algorithm is valid before using it - not doing this now, since Amazon has it hardcoded
        Dim hash As System.Security.Cryptography.KeyedHashAlgorithm = KeyedHashAlgorithm.Create(algorithm)

        ' Encode message and key
        Dim utf8 As New UTF8Encoding()
        Dim data() As Byte = utf8.GetBytes(strToSign)
        hash.Key = utf8.GetBytes(key)

        ' Return base64-encoded digest of encoded message
        Return Convert.ToBase64String(hash.ComputeHash(data))
    End Function

    ''' <summary>
    ''' Wraps ordinal comparison so keys sort by character code, which puts upper case before lower
    ''' case. "AWSAccessKeyId" sorts ahead of "Artist" because 'W' (0x57) is below 'r' (0x72); a
    ''' culture-aware sort could order them differently.
    ''' </summary>
    Private Class MyStrComparer
        Implements IComparer(Of String)
        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
            Return StringComparer.Ordinal.Compare(x, y)
        End Function
    End Class

    Private Sub SortList(ByVal s As List(Of String))
        s.Sort(New MyStrComparer)
    End Sub


    ''' <summary>
    ''' Builds the request URL from params. It sorts the keys, joins them as key=value pairs with
    ''' "&amp;", signs the exact query text, and appends the encoded signature as the last
    ''' parameter.
    ''' </summary>
    Private Function GetQueryString(ByVal params As Dictionary(Of String, String)) As String
        Dim query As String = ""
        Dim BaseURL As String
        Dim CurExt As String

        Dim sortedParamKeys As New List(Of String)
        Dim pKeys As Dictionary(Of String, String).KeyCollection.Enumerator
        pKeys = params.Keys.GetEnumerator
        While pKeys.MoveNext
            sortedParamKeys.Add(pKeys.Current)
        End While
        ' The query is built in sorted order, and that same text is signed, so the service can
        ' rebuild the identical string to verify it.
        SortList(sortedParamKeys)


        For Each key As String In sortedParamKeys
            Dim pval As String = params(key)

            If query.Length > 0 Then
                query += "&"
            End If

            ' Keys are appended as they are, and only values go through URLEncode. A Keywords
            ' value of "Rock & Roll" becomes "Keywords=Rock%20%26%20Roll".
            query += key
            query += "=" + URLEncode(pval)
        Next

        CurExt = "com"
        ' The stored "CurExt" option picks the regional host, such as "com". The same suffix feeds
        ' both BaseURL and StringToSign, and the two have to agree for the signature to match the
        ' request.
        CurExt = GetOption("CurExt", CurExt)

        BaseURL = "http://webservices.amazon." & CurExt & "/onca/xml?"
        Dim StringToSign As String
        Dim Signature As String

        ' The signed text is the method, host, path and query, each separated by a line feed, in
        ' that order. Changing any part without changing the request itself would invalidate the
        ' signature.
        StringToSign = "GET" + vbLf + "webservices.amazon." + CurExt + vbLf + "/onca/xml" + vbLf + query
        Signature = CreateSignature(StringToSign)
        ' A Base64 signature can contain "+", "/" and "=", so it is escaped too. For example, "+"
        ' becomes "%2B" and "=" becomes "%3D".
        Return BaseURL + query + "&Signature=" & URLEncode(Signature)
    End Function

    ''' <summary>
    ''' Fills Albums with one entry per result item that has at least one image, reporting progress
    ''' through StatusUpdate before downloading and before parsing each page. SongName takes no part
    ''' in the request. Both the normal end and the NOTFOUND jump return 0. Because the array is
    ''' sized up front, slots beyond AlbumIndex can remain unused.
    ''' </summary>
    Public Function GetSongDetails(ByVal ArtistSearch As Boolean, ByVal SearchParam1 As String, ByVal SearchParam2 As String, ByVal SongName As String, ByRef Albums() As generalTypes.AlbumType, ByVal StatusUpdate As generalTypes.UpdateStatusType) As Integer Implements IPlugin.GetSongDetails
        Dim TargetList As XML.XMLNode
        Dim TargetNode As XML.XMLNode
        Dim InList As XML.XMLNode
        Dim InNode As XML.XMLNode
        Dim AlbumIndex As Integer = 0
        Dim i As Integer
        Dim LargeArt As Boolean
        Dim AlbumsSized As Boolean
        Dim URL As String
        Dim PageNum As Integer = 1

        Dim xmldoc As New XML.XmlDocument
        ' With no resolver, any external DTD or entity the response refers to is not fetched while
        ' loading.
        xmldoc.XmlResolver = Nothing
        URL = ""
        Dim GetOutOfHere As Boolean = False
        Dim ErrString As String = ""
        Try
            ' The Integer PageNum acts as the loop condition: any non-zero page keeps looping, and
            ' setting it to 0 ends the loop.
            Do While PageNum
                Dim TotalPages As Integer
                TotalPages = 0
                StatusUpdate("Downloading results, page " & PageNum.ToString)
                ' The dictionary and its Timestamp are rebuilt for every page, so each page gets
                ' its own signed URL.
                Dim opts As New Dictionary(Of String, String)
                opts.Add("Service", "AWSECommerceService")
                opts.Add("Operation", "ItemSearch")
                opts.Add("AssociateTag", "webservices-20")
                opts.Add("SearchIndex", "Music") ' Getting confused with other search types. Should be OK.
                opts.Add("ResponseGroup", "Small,Tracks,Images,ItemAttributes")
                ' An artist search with an artist sends Artist=SearchParam1 and
                ' Keywords=SearchParam2. An artist search without one sends only
                ' Keywords=SearchParam2. Any other search sends Keywords=SearchParam1.
                If ArtistSearch = True Then
                    If SearchParam1 <> "" Then
                        opts.Add("Artist", SearchParam1)
                        opts.Add("Keywords", SearchParam2)
                    Else
                        opts.Add("Keywords", SearchParam2)
                    End If

                Else
                    opts.Add("Keywords", SearchParam1)
                End If
                opts.Add("ItemPage", PageNum.ToString)

                ' The UTC time is formatted with the invariant culture, so the separators and
                ' digits do not depend on the machine's locale. The "T" and "Z" are copied
                ' literally.
                opts.Add("Timestamp", System.DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", System.Globalization.CultureInfo.InvariantCulture))
                opts.Add("AWSAccessKeyId", "YOUR_AWS_ACCESS_KEY_ID")

                URL = GetQueryString(opts)

                ' A Nothing result is treated as no network access. The exception it throws lands
                ' in the general Catch, which turns it into an error entry.
                Dim respdata() As Byte = GetURLActual(URL)
                If respdata IsNot Nothing Then
                    xmldoc.Load(New System.IO.MemoryStream(respdata))
                Else
                    Throw New Exception("No Net Access. Please check your Internet settings and firewall")
                End If


                StatusUpdate("Processing results of page " & PageNum.ToString)
                i = 0
                ' Looks for a top-level node named ItemSearchResponse and then its Items child. If
                ' either is missing, the code jumps to NOTFOUND and leaves Albums as it stands.
                Do While (xmldoc.ChildNodes.Item(i).Name) <> "ItemSearchResponse"
                    i = i + 1
                    If i >= xmldoc.ChildNodes.Count Then GoTo NOTFOUND
                Loop
                InNode = xmldoc.ChildNodes.Item(i)
                i = 0
                Do While InNode.ChildNodes.Item(i).Name <> "Items"
                    i += 1
                    If i >= InNode.ChildNodes.Count Then GoTo NOTFOUND
                Loop

                InNode = InNode.ChildNodes.Item(i)



                Dim j As Integer
                ' Albums is first sized and slot 0's lists are created when TotalResults is seen.
                ' Item nodes therefore rely on TotalResults appearing before them within Items.
                For j = 0 To InNode.ChildNodes.Count - 1
                    TargetNode = InNode.ChildNodes.Item(j)
                    If TargetNode.Name = "TotalPages" Then
                        ' Get total number of pages available and set loop counters accordingly
                        TotalPages = Convert.ToInt32(TargetNode.InnerText)

                    ElseIf TargetNode.Name = "TotalResults" Then
                        ' At most ten pages are read, so no more results than ten pages of this size are kept in advance; the array still grows as items arrive
                        If Not AlbumsSized Then ReDim Albums(Min(Convert.ToInt32(TargetNode.InnerText), InNode.ChildNodes.Count * 10)) : Albums(AlbumIndex).Artist = New List(Of String)() : Albums(AlbumIndex).Tracks = New List(Of String) : AlbumsSized = True

                    ElseIf TargetNode.Name = "Item" Then
                        TargetList = TargetNode
                        Dim k As Integer
                        For k = 0 To TargetList.ChildNodes.Count - 1
                            TargetNode = TargetList.ChildNodes.Item(k)
                            Select Case TargetNode.Name
                                Case "ItemAttributes"
                                    Dim x As Integer
                                    InList = TargetNode
                                    For x = 0 To InList.ChildNodes.Count - 1
                                        TargetNode = InList.ChildNodes.Item(x)
                                        Select Case TargetNode.Name
                                            Case "Title"
                                                Albums(AlbumIndex).Name = TargetNode.InnerText
                                                Albums(AlbumIndex).ArtSize = -99
                                            Case "Artist"
                                                Albums(AlbumIndex).Artist.Add(TargetNode.InnerText)
                                            Case "ReleaseDate"
                                                ' Only the year is kept: a ReleaseDate of
                                                ' "1999-05-04" gives "1999".
                                                Albums(AlbumIndex).Year = TargetNode.InnerText.Substring(0, 4)
                                        End Select

                                    Next
                                Case "Tracks"
                                    Dim lNode As XML.XMLNode
                                    Dim l, m As Integer

                                    ' Every disc appends its tracks to Tracks, and TrackCount
                                    ' counts them all. Discs of 10 and 12 tracks give 22 entries
                                    ' and a TrackCount of 22.
                                    For l = 0 To TargetNode.ChildNodes.Count - 1
                                        lNode = TargetNode.ChildNodes(l)

                                        If lNode IsNot Nothing Then

                                            For m = 0 To lNode.ChildNodes.Count - 1
                                                Albums(AlbumIndex).Tracks.Add(lNode.ChildNodes(m).InnerText)
                                            Next
                                            Albums(AlbumIndex).TrackCount = Albums(AlbumIndex).Tracks.Count


                                        End If
                                    Next
                                Case "DetailPageURL"
                                    If Not TargetNode.InnerText Is Nothing Then
                                        Albums(AlbumIndex).ProductPage = TargetNode.InnerText
                                    Else
                                        Albums(AlbumIndex).ProductPage = ""
                                    End If
                                Case "LargeImage"
                                    Dim l As Integer
                                    For l = 0 To TargetNode.ChildNodes.Count - 1
                                        If TargetNode.ChildNodes(l).Name = "URL" Then
                                            ' If several URL children are present, the last one
                                            ' wins; the medium and small cases below behave the
                                            ' same way.
                                            Albums(AlbumIndex).Image = TargetNode.ChildNodes(l).InnerText
                                        End If
                                    Next
                                Case "MediumImage"
                                    Dim l As Integer
                                    For l = 0 To TargetNode.ChildNodes.Count - 1
                                        If TargetNode.ChildNodes(l).Name = "URL" Then
                                            Albums(AlbumIndex).ImageMed = TargetNode.ChildNodes(l).InnerText
                                        End If
                                    Next
                                Case "SmallImage"
                                    Dim l As Integer
                                    For l = 0 To TargetNode.ChildNodes.Count - 1
                                        If TargetNode.ChildNodes(l).Name = "URL" Then
                                            Albums(AlbumIndex).ImageSmall = TargetNode.ChildNodes(l).InnerText
                                        End If
                                    Next
                            End Select

                        Next

                        ' The option is read again for each item. When LargeArt is False, an empty
                        ' Image takes the medium URL, or the small one if there is no medium. When
                        ' it is True there is no fallback, so an item with only a medium image is
                        ' still kept, with Image left empty.
                        LargeArt = CBool(GetOption("LargeArt", "False"))
                        If Albums(AlbumIndex).Image = "" And Albums(AlbumIndex).ImageMed <> "" And LargeArt = False Then
                            Albums(AlbumIndex).Image = Albums(AlbumIndex).ImageMed
                        End If
                        If Albums(AlbumIndex).Image = "" And Albums(AlbumIndex).ImageSmall <> "" And LargeArt = False Then
                            Albums(AlbumIndex).Image = Albums(AlbumIndex).ImageSmall
                        End If

                        ' Items with no image at all do not advance AlbumIndex, so the next item
                        ' writes into the same slot, once the skipped item's artists and tracks
                        ' are cleared from it.
                        If Albums(AlbumIndex).ImageSmall = "" And Albums(AlbumIndex).ImageMed = "" And Albums(AlbumIndex).Image = "" Then
                            Albums(AlbumIndex).Artist.Clear()
                            Albums(AlbumIndex).Tracks.Clear()
                            Continue For
                        End If

                        ' Each kept item moves the index on and prepares the next slot. New lists
                        ' are needed before Artist.Add and Tracks.Add can run, and the image, page
                        ' and year fields are reset.
                        AlbumIndex = AlbumIndex + 1
                        ' Grows the array by one slot once the up-front size from TotalResults is
                        ' used up. ReDim Preserve keeps the entries already filled.
                        If AlbumIndex > UBound(Albums) Then ReDim Preserve Albums(AlbumIndex)
                        Albums(AlbumIndex).Artist = New List(Of String)
                        Albums(AlbumIndex).Tracks = New List(Of String)
                        Albums(AlbumIndex).Image = ""
                        Albums(AlbumIndex).ImageMed = ""
                        Albums(AlbumIndex).ImageSmall = ""
                        Albums(AlbumIndex).ProductPage = ""
                        Albums(AlbumIndex).Year = "0"
                    End If
                Next

                ' With TotalPages = 3, pages 1, 2 and 3 are read. With no TotalPages node it stays
                ' 0 and only page 1 is read. With 25 pages, reading stops after page 10.
                If TotalPages <= PageNum Or PageNum = 10 Then
                    PageNum = 0
                Else
                    PageNum = PageNum + 1
                End If
            Loop
            GetOutOfHere = False
            Exit Try
        Catch ex As Threading.ThreadAbortException
            GetOutOfHere = False
            Exit Try

        Catch ex As System.Xml.XmlException
            ' Shows the parse error and opens the last signed URL in the browser so the raw reply
            ' can be seen, then falls through to the error entry below.
            Dim ErrForm As New frmError
            ErrForm.InBox("There was an error with the XML parsing. The XML will be opened in a new Web Browser Window. Please send the URL of that window AND the following error message to Sam [sam AT vendor.example] or to the forums at veltaDex." & ex.ToString)
            Process.Start(URL)


            GetOutOfHere = True
            ErrString = "Bad XML data parsed : " & ex.ToString
            Exit Try
        Catch ex As System.Net.WebException
            ErrString = "Amazon Access unavailable. Please check all internet settings, and ensure firewall is allowing iArt"
            GetOutOfHere = True
            Exit Try

        Catch ex As Exception
            ErrString = "Error : " & ex.Message
            GetOutOfHere = True
            Exit Try
        Finally
            ' Every failure path except thread abort sets GetOutOfHere. Albums is then replaced by
            ' one blank entry whose Name holds ErrString, so the caller displays the message in
            ' place of an album title.
            If GetOutOfHere = True Then
                ReDim Albums(0)
                Albums(0).Artist = New List(Of String)
                Albums(0).Tracks = New List(Of String)
                Albums(0).Image = ""
                Albums(0).ImageMed = ""
                Albums(0).ImageSmall = ""
                Albums(0).ProductPage = ""
                Albums(0).Year = "0"
                Albums(0).Name = ErrString

            End If
        End Try
        Return 0
' This is reached only by GoTo from inside the Try; Finally has already run with GetOutOfHere
' False. Exit Function returns the Integer default, 0.
NOTFOUND:
        Exit Function

    End Function

    ''' <summary>
    ''' Shows the options form modally; the settings it handles are the ones read here through
    ''' GetOption.
    ''' </summary>
    Public Sub ShowOptionsDialog() Implements iArt.Interfaces.IPlugin.ShowOptionsDialog
        Dim OpForm As New frmOptions
        OpForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' This plugin offers no extra options, so it returns an empty Collection.
    ''' </summary>
    Public Function GetOtherOptions() As Microsoft.VisualBasic.Collection Implements iArt.Interfaces.IPlugin.GetOtherOptions
        Return New Collection
    End Function
End Class
