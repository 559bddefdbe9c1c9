' Downloads one file in the background while showing a modal progress dialog. Download stores the
' source and target, then calls ShowDialog, whose Load handler starts StartDL on a separate
' thread. StartDL fetches the bytes, reports progress through DownloadProgress, and writes the
' result to the target file. Whichever way the download ends, the form is closed, which returns
' control to Download. The timer and the Cancel button stop the download early by aborting that
' thread.
Option Compare Text
Option Explicit On
Option Strict On

Imports VELVOTEC.Utils
Imports System.Net
Imports System.IO

Public Class frmDownload
    Private pDownload As VELVOTEC.Utils.WebDownload.WebDownload
    Private FileFrom As String
    Private FileTO As String
    Private DlThread As System.Threading.Thread

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmDownload_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FileFrom and FileTO must already be set when this runs, which Download ensures by
        ' setting them before ShowDialog.
        DlThread = New System.Threading.Thread(AddressOf StartDL)
        DlThread.Start()
    End Sub

    Private Sub StartDL()
        Try
            pDownload = New WebDownload.WebDownload

            LogNow("Started DL")

            Try
                ' The call blocks this thread and invokes DownloadProgress on it. A Nothing result
                ' writes no file, but the form still closes through the outer Finally.
                Dim ImageBytes As Byte() = pDownload.Download(Me.FileFrom, New WebDownload.DownloadProgressHandler(AddressOf Me.DownloadProgress))
                If ImageBytes IsNot Nothing Then
                    Dim Writer As BinaryWriter
                    'Opening the file for writing, over an older copy
                    Using outFile As New FileStream(Me.FileTO, FileMode.Create)
                        Writer = New BinaryWriter(outFile)
                        Writer.Write(ImageBytes)
                        Writer.Close()
                    End Using
                    Writer = Nothing
                End If
            Catch ex As WebException
                LogNow("Error!")
                MsgBox("Error loading image..")
                CloseForm()
                Exit Sub
            Finally
                pDownload = Nothing
            End Try

            LogNow("Ended DL")
        Catch x As Threading.ThreadAbortException
            Exit Sub
        Catch ex As WebException
            LogNow("weberror on StartDL : " & ex.ToString)
            Exit Sub
        Catch ex As Exception
            LogNow("Error on DL : " & ex.ToString)
            Exit Sub
        Finally
            ' Every exit path closes the dialog, which lets ShowDialog in Download return.
            CloseForm()
        End Try
    End Sub

    ''' <summary>
    ''' The download thread may not touch the form, so it has the form's own thread close it.
    ''' </summary>
    Private Sub CloseForm()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        Else
            Me.Close()
        End If
    End Sub

    Public Sub Download(ByVal From As String, ByVal ToFile As String)
        Me.FileFrom = From
        Me.FileTO = ToFile
        Me.ShowDialog()
        Me.Close()
    End Sub

    Public Sub DownloadProgress(ByVal bytesSoFar As Integer, ByVal totalBytes As Integer)
        ' Called on the download thread; the bar is set on the form's own thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New WebDownload.DownloadProgressHandler(AddressOf DownloadProgress), bytesSoFar, totalBytes)
            Exit Sub
        End If
        ' Maximum is set before Value so that the new value is within range, for example 500 out
        ' of 1000.
        Me.prgDownload.Maximum = totalBytes
        Me.prgDownload.Value = bytesSoFar
        Me.prgDownload.Refresh()
        Me.Refresh()
    End Sub

    Private Sub tmrTimeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick
        Static Seconds As Integer = 0
        Seconds += 1
        ' Because the check is an equality, each limit fires only at that exact tick count. The
        ' no-progress limit aborts only if the bar is still at zero.
        If Seconds = My.Settings.NoProgressTimeout Then
            If prgDownload.Value = 0 Then
                ' no progress for allowed time, terminate download
                Me.DlThread.Abort()
                Me.Close()
            End If
        End If
        If Seconds = My.Settings.DownloadTimeout Then
            ' downloading for too long, terminate download
            Me.DlThread.Abort()
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Aborting raises ThreadAbortException in StartDL, whose Finally then closes the form.
        Me.DlThread.Abort()
    End Sub
End Class
