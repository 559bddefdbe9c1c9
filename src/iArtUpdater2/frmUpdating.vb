Imports System.IO

Partial Public Class frmUpdating

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.frmUpdating)
    End Sub

    ''' <summary>
    ''' Any command-line text is taken whole as the program folder; with no arguments the updater's
    ''' own folder is used, so the updater must run from the program folder or be given that folder.
    ''' </summary>
    Public Function GetiArtPath() As String
        If Command() = "" Then
            Return Application.StartupPath
        Else
            Return Command()
        End If
    End Function

    ''' <summary>
    ''' Builds the path once and caches it in UpdatesPath. It drops the last two folders of the
    ''' per-user local data path, then appends "iArt" and "Updates". It creates the folder if
    ''' missing, so Directory.GetFiles in UpdateProgram does not fail on a first run.
    ''' </summary>
    Public Function GetUpdatesPath() As String
        If UpdatesPath Is Nothing Then
            UpdatesPath = Application.LocalUserAppDataPath
            UpdatesPath = Path.GetDirectoryName(UpdatesPath)
            UpdatesPath = Path.GetDirectoryName(UpdatesPath)
            UpdatesPath = Path.Combine(UpdatesPath, "iArt")
            UpdatesPath = Path.Combine(UpdatesPath, "Updates")
            If System.IO.Directory.Exists(UpdatesPath) = False Then
                System.IO.Directory.CreateDirectory(UpdatesPath)
            End If
        End If

        Return UpdatesPath
    End Function
    ''' <summary>
    ''' Cache for GetUpdatesPath; Nothing until its first call.
    ''' </summary>
    Dim UpdatesPath As String
    ''' <summary>
    ''' Set on the first activation so that later activations do not start a second update.
    ''' </summary>
    Dim Loaded As Boolean
    Private Sub frmUpdating_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not Loaded Then
            Loaded = True
            tmrLoaded.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The timer turns itself off before updating, so UpdateProgram runs once per start.
    ''' </summary>
    Private Sub tmrLoaded_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoaded.Tick
        tmrLoaded.Enabled = False
        UpdateProgram()
    End Sub

    ''' <summary>
    ''' Only ".rar" packages, in any case, are unpacked into the program folder; any other file only
    ''' gets a message. Failures end in a message and are not rethrown, so UpdateProgram goes on to
    ''' delete the file and handle the rest.
    ''' </summary>
    Private Sub UnpackFile(ByVal f As String)
        Try
            If f.ToLower.EndsWith(".rar") Then
                Dim Pack As New Decompressor(f)
                If Pack.UnPackAll(GetiArtPath) = False Then
                    Throw New Exception("Could not extract")
                End If
                Pack = Nothing
            Else
                MessageBox.Show("Unknown package found! Package is " & IO.Path.GetFileName(f), "Uknown Package", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("There was an error uncompressing a package. You may have a corrupted install. Please reinstall iArt from http://www.softwarevendor.example" & vbCrLf & vbCrLf & "Package that failed was: " & IO.Path.GetFileName(f), "Package Installation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Sub UpdateProgram()
        Try
            Dim hasProcess As Boolean
            ' Counts ten kill passes: the loop ends once iPasses passes 10, starting from 1.
            Dim iPasses As Integer = 1
            Do
                ' Reset on each pass, so after the loop it only tells whether the tenth pass still
                ' found a running copy.
                hasProcess = False
                For Each p As Process In Process.GetProcessesByName("iArt.net")
                    hasProcess = True
                    p.Kill()
                Next

                'Allow other stuff to run
                Application.DoEvents()

                iPasses += 1
            Loop Until iPasses > 10

            Application.DoEvents()

            If hasProcess Then
                MessageBox.Show("Update may fail, as there are still iArt processes running that cannot be killed! Please restart your computer, and reinstall iArt from http://www.softwarevendor.example to ensure that you are using the latest version.", "iArt Cannot Be Updated", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' Every file in the updates folder is unpacked and then deleted, whatever its type.
            For Each f As String In Directory.GetFiles(GetUpdatesPath)
                UnpackFile(f)
                ' Six delete attempts; errors are ignored so that one locked file does not stop
                ' the other packages.
                For t As Integer = 0 To 5
                    Try
                        File.Delete(f)
                    Catch ex As Exception
                    End Try
                Next
            Next
        Catch ex As Exception
            MessageBox.Show("iArt could not be updated fully. Please reinstall iArt from http://www.softwarevendor.example" & vbCrLf & vbCrLf & ex.Message, "iArt Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.DoEvents()
            ' Reached from Finally, so the program is started again whether the update worked or
            ' not.
            StartIart()

            Me.Close()
            Application.Exit()
        End Try
    End Sub

    Private Sub StartIart()
        StartProcess(Path.Combine(GetiArtPath, "iArt.net.exe"))
    End Sub

    Private Sub StartProcess(ByVal p As String)
        ' Major version 6 and above, Windows Vista onward, starts the program through a Task
        ' Scheduler task; older versions start it directly.
        If Environment.OSVersion.Version.Major < 6 Then
            System.Diagnostics.Process.Start(p)
        Else
            ScheduleTask(p, "")
        End If
    End Sub

    ''' <summary>
    ''' Uses the Task Scheduler COM service through late binding, with every object typed as Object.
    ''' It registers a task that runs strCommand, waits for it to start and then deletes the task.
    ''' </summary>
    Private Sub ScheduleTask(ByVal strCommand As String, ByVal strArguments As String)
        On Error GoTo 0

        Dim Service As Object
        Dim RootFolder As Object
        Dim TaskDef As Object
        Dim Settings As Object
        Dim TriggerCollection As Object
        Dim Trigger As Object
        Dim ActionCollection As Object
        Dim Action As Object
        Dim stTaskName As String
        Dim CurrentTime As Date
        Dim RegisterTask As Object
        Dim hr As Integer
        Dim intX As Integer


        '
        ' Create the TaskService object
        '
        Service = CreateObject("Schedule.Service")
        Call Service.Connect
        RootFolder = Service.GetFolder("\")


        ' get an random number so multiple people
        ' using the function will not conflict
        CurrentTime = Now
        ' Seeds the generator from the current time, so separate runs get different task names.
        Randomize(CurrentTime.ToFileTimeUtc)


        ' create the task name
        stTaskName = "MyBackgroundTask " & CStr(Rnd(1000))

        ' delete the task in case it already exists
        On Error Resume Next
        ' Errors are ignored here because the task normally does not exist yet.
        RootFolder.DeleteTask(stTaskName, 0)
        On Error GoTo 0


        '
        ' Create the task definition object to create the task.
        '
        TaskDef = Service.NewTask(0)

        '
        ' Add general level tasks
        '
        Settings = TaskDef.Settings

        ' Operational tasks
        Settings.StopIfGoingOnBatteries = False
        ' With both battery settings off, the task starts and keeps running on battery power.
        Settings.DisallowStartIfOnBatteries = False

        '
        '     Set the trigger collection which defines WHEN the task executes.
        '
        TriggerCollection = TaskDef.Triggers
        '
        '     Create a registration trigger.
        '     See http://msdn2.microsoft.com/en-us/library/FSSSTask.cs.Trigger.cs.TriggerType.cs.aspx
        '     for list of trigger types.
        '
        Trigger = TriggerCollection.Create(7)


        '
        ' Specify the action for the task to run.
        '
        ActionCollection = TaskDef.Actions

        '
        ' Create an action object for the task.
        '
        Action = ActionCollection.Create(0)
        Action.Path = strCommand
        Action.Arguments = strArguments

        '
        ' Register the task
        '
        RegisterTask = RootFolder.RegisterTaskDefinition(stTaskName, TaskDef, 2, "S-1-5-32-545", Nothing, 4, "")
        ' 2 = TASK_CREATE_OR_UPDATE
        ' "S-1-5-32-545" local user group
        ' 4 = TASK_LOGON_GROUP

        ' wait for the task to start
        For intX = 0 To 100
            ' Polls up to 101 times, 100 ms apart, so the wait is about ten seconds at most; the
            ' task is deleted afterwards whether it started or not.
            hr = RegisterTask.State
            If hr = 4 Then   ' TASK_STATE_RUNNING
                Exit For
            End If
            Threading.Thread.Sleep(100)

        Next

        '
        ' delete the task
        '
        RootFolder.DeleteTask(stTaskName, 0)

    End Sub
End Class
