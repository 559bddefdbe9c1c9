' Shared types and string helpers: an album record with a name comparer, callback delegates for
' lyrics and status, and functions that filter characters, split paths, extract text between
' markers, hash text and convert HTML text. Both HTML decoders wrap the text in a p element and
' let XmlDocument resolve references. The CommonFunctions.HTML decoder first loads named entities
' from a file into a module-level list. It then rewrites them as numeric references, which the XML
' parser can resolve.
Option Strict On
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography

Public Class cldD
    Dim Data As String
End Class

Public Module generalTypes
#Region "iArt Types"
    ''' <summary>
    ''' As a structure, AlbumType is copied on assignment, so SetImage, SetYear and SetName change
    ''' only the copy they are called on. The Tracks and Artist lists are shared by the copies,
    ''' because both fields hold references.
    ''' </summary>
    Public Structure AlbumType
        Dim Name As String
        Dim Image As String
        Dim ImageMed As String
        Dim ImageSmall As String
        Dim ArtSize As Integer
        Dim Tracks As List(Of String)
        Dim Year As String
        Dim Artist As List(Of String)
        Dim ProductPage As String
        Dim TrackCount As Integer
        Dim ImageIsText As Boolean
        Dim ImageTextURL As String
        Dim SpecialType As String
        Dim indexNum As Integer
        Overrides Function ToString() As String
            ' The placeholder name "iArtAuto" is shown as "Unknown Album Result".
            If Name = "iArtAuto" Then Return "Unknown Album Result"
            Return Name
        End Function
        Public Sub New(ByVal albumName As String, Optional ByVal special As Boolean = False)
            Name = albumName
            Year = ""
            Tracks = New List(Of String)
            Artist = New List(Of String)
            ' When special is False, SpecialType stays Nothing. Image and the other fields that
            ' are not set here keep their defaults.
            If special Then
                SpecialType = albumName
            End If
        End Sub

        Public Sub SetImage(ByVal imgName As String)
            Image = imgName
        End Sub
        Public Sub SetYear(ByVal imgYear As String)
            Year = imgYear
        End Sub

        Public Sub SetName(ByVal newName As String)
            Name = newName
        End Sub
    End Structure

    Public Class AlbumTypeComparer
        Implements IComparer
        Public Function Compare(ByVal o1 As Object, ByVal o2 As Object) As Integer Implements IComparer.Compare
            Dim a1 As AlbumType = DirectCast(o1, AlbumType)
            Dim a2 As AlbumType = DirectCast(o2, AlbumType)
            ' Binary comparison is case-sensitive and ordinal, so "Zed" sorts before "abc".
            Return (StrComp(a1.Name, a2.Name, CompareMethod.Binary))
        End Function
    End Class
 
    Public Delegate Sub LyricsCompleteType(ByVal Artist As String, ByVal Song As String, ByVal Lyrics As String, ByVal MetaInfo As String)
    Public Delegate Sub UpdateStatusType(ByVal NewStatus As String)

#End Region


End Module

Namespace CommonFunctions
Public Module mdlCommon


    Public Function CleanString(ByVal AString As String, Optional ByVal RemoveSpace As Boolean = True) As String
        ' VB treats Nothing and "" as equal, so both give "Unknown".
        If AString = Nothing Then Return "Unknown"
        Dim CleanLine As String = ""
        For pos = 1 To AString.Length
            Dim asciiVal As Integer
            Dim OneChar As String = Mid(AString, pos, 1)
            asciiVal = Asc(UCase(OneChar))
            ' Keeps ASCII letters, digits and, when RemoveSpace is False, spaces. For example,
            ' "Hello, World 2" gives "HelloWorld2", and accented letters are dropped.
            If (asciiVal >= 65 And asciiVal <= 90) Or (asciiVal = 32 And Not RemoveSpace) Or IsNumeric(OneChar) Then CleanLine = CleanLine & Mid(AString, pos, 1)
        Next

        Return CleanLine
    End Function

    ''' <summary>
    ''' TheString is passed ByRef, so the caller's variable is changed in place.
    ''' </summary>
    Public Sub NewClean(ByRef TheString As String)
        TheString=Replace(TheString, "é", "e", , , CompareMethod.Text)
        TheString=Replace(TheString, "ö", "o", , , CompareMethod.Text)
    End Sub

    Public Function GetFile(ByVal Text As String) As String
        ' Uses the last backslash, or the last forward slash if there is no backslash. "a\b.txt"
        ' gives "b.txt", and with no slash LastSlash is 0, so the whole string comes back.
        Dim LastSlash As Integer = InStrRev(Text, "\")
        If LastSlash=0 Then LastSlash=InStrRev(Text, "/")
        Return Mid(Text, LastSlash+1)
    End Function

    Public Function GetDirectory(ByVal Text As String) As String
        Dim LastSlash As Integer = InStrRev(Text, "\")
        If LastSlash=0 Then LastSlash=InStrRev(Text, "/")
        ' Keeps the text up to and including the slash, so "a\b.txt" gives "a\", and with no slash
        ' the result is "".
        Return Left(Text, LastSlash)
    End Function

    Public Function GetBetween(ByRef Line As String, ByVal TStart As String, ByVal TEnd As String) As String
        Dim TagStart As Integer
        Dim TagEnd As Integer
        TagStart = InStr(Line, TStart, CompareMethod.Text)
        ' Both markers match case-insensitively. For example, "<b>Hi</b>" with "<b>" and "</b>"
        ' gives TagStart 1 and TagEnd 6, and returns "Hi"; "<b></b>" gives "".
        TagEnd = InStr(TagStart + Len(TStart), Line, TEnd, CompareMethod.Text)
        If TagStart = 0 Or TagEnd = 0 Then
            GetBetween = ""
        Else
            Return Mid(Line, TagStart + Len(TStart), TagEnd - TagStart - Len(TStart))
        End If
    End Function


    ''' <summary>
    ''' Hashes the UTF-16 bytes of the text. The Base64 of the 16-byte digest is 24 characters, and
    ''' stripping "+", "/" and the "==" padding leaves at most 22 letters and digits. Empty input
    ''' gives "".
    ''' </summary>
    Public Function MakeMD5(ByVal SourceText As String) As String
        If Len(SourceText) = 0 Then Return ""
        Dim ue As UnicodeEncoding = New UnicodeEncoding()
        Dim Text As Byte() = ue.GetBytes(SourceText)
        Dim hashvalue As Byte()
        Dim hasher As MD5 = New MD5CryptoServiceProvider()
        hashvalue = hasher.ComputeHash(Text)
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
        Dim result As String = System.Convert.ToBase64String(hashvalue)
        result = re.Replace(result, "")
        Return result
    End Function

    Public Function GetHTMLEncoding(ByVal Input As String) As String
        Dim doc As Xml.XmlDocument = New Xml.XmlDocument()
        Dim temp As Xml.XmlText = doc.CreateTextNode(Input)
        ' The serialized text node escapes &, < and >.
        Return temp.OuterXml
    End Function

    Public Function GetHTMLDecoding(ByVal Input As String) As String
        Try
            ' NUL is not a legal XML character, so it is removed before parsing.
            Input = Input.Replace(Chr(0), "")
            Dim doc As Xml.XmlDocument = New Xml.XmlDocument()
            ' The padding spaces and any spaces at the ends of the input are removed by Trim. Text
            ' that is not valid XML, such as a bare "&", fails to parse, and the input minus NULs
            ' is returned.
            doc.LoadXml("<p>" & "  " & Input & "  " & "</p>")
            Return Trim(doc.SelectSingleNode("p").InnerText)
        Catch ex As Exception
            Return Input
        End Try
    End Function


End Module

End Namespace

Namespace CommonFunctions.HTML
Public Module mdlHTML

    Private LoadedEntities As Boolean = False
    ''' <summary>
    ''' Filled once by LoadEntities and read by ReplaceEntities. The flag is set only after a
    ''' complete load.
    ''' </summary>
    Private EntityList As Collection = New Collection()

    Private Function ReplaceEntities(ByVal Input As String) As String
        For Each EntityItem As Object In EntityList
            Dim Entity As AnEntity = CType(EntityItem, AnEntity)
            If InStr(Input, Entity.Name) > 0 Then
                ' Replace is case-sensitive and runs in file order, so "&NBSP;" is left for the
                ' XML parser.
                Input = Replace(Input, Entity.Name, Entity.Replacement)
            End If
        Next
        Return Input
    End Function

    Public Function GetHTMLDecoding(ByVal Input As String) As String
        If LoadedEntities = False Then
            Debug.Write("ENtites Not Loaded")
            ' The relative file name is resolved against the working directory. A failure to open
            ' it happens outside the Try below and reaches the caller, and because LoadedEntities
            ' stays False, the next call tries again.
            LoadEntities("HTMLEntities.txt")
        End If

        Try
            ' Named entities are turned into numeric references first because the XML parser
            ' resolves only numeric ones and the five XML names. For example, &nbsp; becomes
            ' &#160; when the file defines it.
            Input = ReplaceEntities(Input)
            Dim doc As Xml.XmlDocument = New Xml.XmlDocument()
            ' Unlike the CommonFunctions version, this one adds no padding and does not Trim the
            ' result.
            doc.LoadXml("<p>" & Input & "</p>")
            Return doc.SelectSingleNode("p").InnerText
        Catch ex As Exception
            ' On a parse failure, the input comes back with its named entities already rewritten
            ' as numeric references.
            Return Input
        End Try
    End Function

    Private Structure AnEntity
        Dim Name As String
        Dim Replacement As String
    End Structure

    Public Sub LoadEntities(ByVal EntitiesFile As String)
        ' Each call appends entries, so loading a file twice stores duplicates.
        Dim tempFile As New System.IO.StreamReader(EntitiesFile)
        Dim line As String
        Do While tempFile.Peek() <> -1
            line = tempFile.ReadLine()
            ProcessLine(line)
        Loop
        tempFile.Close()
        LoadedEntities = True
    End Sub

    Private Sub ProcessLine(ByVal line As String)
        Try
            ' A line such as <!ENTITY nbsp CDATA "&#160;" yields the name nbsp and the number 160.
            ' Lines lacking either part are skipped.
            Dim result As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(line, "\!ENTITY[\s]+([A-Z0-9a-z]+)[\s]+")
            Dim code As String = result.Groups(1).Value
            If code <> "" Then
                ' Skips the non-digits after CDATA, such as the quote, "&" and "#", and then
                ' captures the digits before the semicolon.
                result = System.Text.RegularExpressions.Regex.Match(line, "CDATA[\s]+[^0-9]+([0-9]+)\;")
                Dim number As String = result.Groups(1).Value
                If number <> "" Then
                    Dim nEntity As AnEntity
                    nEntity.Name = "&" & code & ";"
                    nEntity.Replacement = "&#" & number & ";"
                    EntityList.Add(nEntity)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
End Namespace
