' Once the form is first activated, a one-shot timer runs the update: it kills every running
' iArt.net process, then unpacks and deletes each update* file in the startup folder. Whatever the
' outcome, it relaunches iArt.net.exe and exits, and any failure is only shown in a message box.
Imports System.IO
Public Class frmUpdating

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private blnLoaded As Boolean

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(frmUpdating)
    End Sub

    Private Sub frmUpdating_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmUpdating_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Activated can fire more than once, so the flag starts the timer only on the first
        ' activation.
        If Not blnLoaded Then
            blnLoaded = True
            Me.tmrLoaded.Enabled = True
        End If
    End Sub

    Private Sub tmrLoaded_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoaded.Tick
        Me.tmrLoaded.Enabled = False
        UpdateProgram()
    End Sub

    Public Sub UpdateProgram()
        Dim k As Integer
        Try

            ' kill the main program incase it is running.
            Do While Process.GetProcessesByName("iArt.net").GetUpperBound(0) >= 0
                ' The process list is fetched afresh on each pass, and the loop ends once no match
                ' remains.
                With Process.GetProcessesByName("iArt.net")(0)
                    .Kill()
                    .WaitForExit()
                End With
            Loop

            Application.DoEvents()
            Application.DoEvents()
            Dim strFileName As String
            Dim objLoader As Decompressor
            ' Dir returns the first match each time, and each file is deleted after extraction.
            ' The counter stops the loop after at most 101 passes.
            Do Until Dir(Path.Combine(Application.StartupPath, "update*"), FileAttribute.Normal) = "" Or k > 100
                k += 1
                strFileName = Path.Combine(Application.StartupPath, Dir(Path.Combine(Application.StartupPath, "update*"), FileAttribute.Normal))
                objLoader = New Decompressor(strFileName)
                ' A False result throws, which skips every remaining update file.
                If objLoader.UnPackAll(Application.StartupPath) = False Then
                    Throw New Exception("Could not extract " & Path.GetFileName(strFileName))
                End If
                objLoader = Nothing
                Kill(strFileName)
            Loop

        Catch ex As Exception
            MessageBox.Show("iArt could not be updated fully. Please reinstall iArt from http://www.softwarevendor.example" & vbCrLf & vbCrLf & ex.Message, "iArt Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.DoEvents()
            ' This runs in Finally, so the program is restarted even after a failed update.
            Process.Start(Path.Combine(Application.StartupPath, "iArt.net.exe"))
            Me.Close()
            Application.Exit()
        End Try

    End Sub
End Class
