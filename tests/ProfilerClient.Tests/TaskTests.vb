Imports System.IO
Imports Xunit

''' <summary>
''' Jobs 1 to 4: the scheduled task, the uninstall and the refusal of a bad customer ID, through
''' the built program and the stand-ins for cmd.exe, schtasks.exe and msiexec.exe.
''' </summary>
Public Class TaskTests

    ''' <summary>
    ''' xUnit builds a fresh instance for each test, so clearing the stores here gives every test an
    ''' empty start for the task and log files.
    ''' </summary>
    Public Sub New()
        ProgramRun.ClearStores()
    End Sub

    <Fact>
    Public Sub CreateTasksLeavesADailyTaskThatRunsTheProgramWithTheID()
        Dim Run As New ProgramRun
        Dim Task As String = Run.CreateTask()
        Assert.Contains("sc=daily", Task)
        ' The task action must quote the program path inside the run folder and pass the customer
        ' ID as its one argument.
        Assert.Contains("tr=""" & Path.Combine(Run.Folder, "ProfilerClient.exe") & """ " & ProgramRun.CustomerID, Task)
        Assert.Matches("st=\d\d:\d\d", Task)
    End Sub

    <Fact>
    Public Sub DeleteTasksRemovesTheTask()
        Dim Run As New ProgramRun
        Run.CreateTask()
        Run.Start("deletetasks")
        ' Removal is checked by polling with WaitFor, not right after Start returns.
        Assert.True(ProgramRun.WaitFor(Function() Not File.Exists(ProgramRun.TaskFile)))
    End Sub

    <Fact>
    Public Sub UninstallRemovesTheTaskAndTheProduct()
        Dim Run As New ProgramRun
        Run.CreateTask()
        Run.Start(ProgramRun.CustomerID & " uninstall")
        Assert.True(ProgramRun.WaitFor(Function() File.Exists(ProgramRun.MsiLog) AndAlso Not File.Exists(ProgramRun.TaskFile)))
        ' Exactly one line is expected, so the uninstall must call the installer once.
        Assert.Equal({"remove {E5F07292-91FF-41B8-BD67-F9B50CC5E0A9}"}, File.ReadAllLines(ProgramRun.MsiLog))
    End Sub

    <Fact>
    Public Sub AnInvalidCustomerIDEndsTheRunBeforeAnyCommand()
        Dim Run As New ProgramRun
        ' The ID here stops short of a full GUID, and the run must give no output.
        Assert.Equal("", Run.Start("3f2504e0-4f89-11d3 createtasks"))
        Assert.Contains("Main(): GetCommandLineParams()", Run.ReadLog("ProfilerDebugging.log"))
        ' Parameter parsing is logged, but no command is ever dispatched.
        Assert.DoesNotContain("RunCommand", Run.ReadLog("ProfilerDebugging.log"))
    End Sub

End Class
