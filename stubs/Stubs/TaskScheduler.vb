' Stand-in for the Windows Task Scheduler, which the updater reaches as
' CreateObject("Schedule.Service"). Registering a task whose triggers hold the registration
' trigger (type 7) starts its actions at once, and the task then reads as running.
Imports System.Runtime.InteropServices

<ProgId("Schedule.Service")>
Public Class TaskService
    Private Shared ReadOnly Root As New TaskFolder

    Public Sub Connect()
    End Sub

    Public Function GetFolder(ByVal Path As String) As TaskFolder
        ' Every path gives the one shared root folder here, while Task Scheduler gives the folder
        ' at that path.
        Return Root
    End Function

    Public Function NewTask(ByVal Flags As Integer) As TaskDefinition
        Return New TaskDefinition
    End Function
End Class

Public Class TaskFolder
    Private ReadOnly Tasks As New Dictionary(Of String, RegisteredTask)

    Public Sub DeleteTask(ByVal Name As String, ByVal Flags As Integer)
        Tasks.Remove(Name)
    End Sub

    Public Function RegisterTaskDefinition(ByVal Name As String, ByVal Definition As TaskDefinition, ByVal Flags As Integer, ByVal UserId As String, ByVal Password As String, ByVal LogonType As Integer, ByVal Sddl As String) As RegisteredTask
        Dim Task As New RegisteredTask With {.State = 3}
        If Definition.Triggers.Exists(Function(Trigger) Trigger.Type = 7) Then
            For Each Action As ExecAction In Definition.Actions
                Process.Start(Action.Path, Action.Arguments)
            Next
            ' State stays 4 (running) here, while Task Scheduler's task goes back to 3 (ready)
            ' once its actions end.
            Task.State = 4
        End If
        Tasks(Name) = Task
        Return Task
    End Function
End Class

Public Class TaskDefinition
    Public ReadOnly Settings As New TaskSettings
    Public ReadOnly Triggers As New TriggerCollection
    Public ReadOnly Actions As New ActionCollection
End Class

Public Class TaskSettings
    Public StopIfGoingOnBatteries As Boolean
    Public DisallowStartIfOnBatteries As Boolean
End Class

Public Class TriggerCollection
    Inherits List(Of Trigger)

    Public Function Create(ByVal Type As Integer) As Trigger
        Dim NewTrigger As New Trigger With {.Type = Type}
        Add(NewTrigger)
        Return NewTrigger
    End Function
End Class

Public Class Trigger
    Public Type As Integer
End Class

Public Class ActionCollection
    Inherits List(Of ExecAction)

    Public Function Create(ByVal Type As Integer) As ExecAction
        Dim Action As New ExecAction
        Add(Action)
        Return Action
    End Function
End Class

Public Class ExecAction
    Public Path As String
    Public Arguments As String
End Class

Public Class RegisteredTask
    Public State As Integer
End Class
