' Stand-in for the outside download helper VELVOTEC.Utils.WebDownload: a plain HTTP download that
' reports its progress as the bytes arrive. Failures reach the caller as WebException.
Imports System.IO
Imports System.Net

Namespace VELVOTEC.Utils.WebDownload

    Public Delegate Sub DownloadProgressHandler(ByVal bytesSoFar As Integer, ByVal totalBytes As Integer)

    Public Class WebDownload
        Public Function Download(ByVal Url As String, ByVal Progress As DownloadProgressHandler) As Byte()
            Using Response As WebResponse = WebRequest.Create(Url).GetResponse(), Body As Stream = Response.GetResponseStream()
                Dim Total As Integer = CInt(Math.Max(Response.ContentLength, 0))
                Dim Received As New MemoryStream
                Dim Buffer(8191) As Byte
                Do
                    Dim Count As Integer = Body.Read(Buffer, 0, Buffer.Length)
                    If Count <= 0 Then Exit Do
                    Received.Write(Buffer, 0, Count)
                    Progress(CInt(Received.Length), Math.Max(Total, CInt(Received.Length)))
                Loop
                Return Received.ToArray()
            End Using
        End Function
    End Class

End Namespace
