Imports System.IO

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the built program under mono as README says, from a folder of its own (so that its Logs,
''' Reports and user settings are its own), with the stand-ins of stubs/bin first on PATH. The
''' stand-ins' stores are shared, so the tests run one at a time.
''' </summary>
Friend Class ProgramRun

    Friend Shared ReadOnly StubsBin As String = FindStubsBin(AppDomain.CurrentDomain.BaseDirectory)
    Friend Shared ReadOnly TaskFile As String = Path.Combine(StubsBin, "tasks", "ProfilerClient.task")
    Friend Shared ReadOnly MsiLog As String = Path.Combine(StubsBin, "msi", "msiexec.log")
    Friend Const CustomerID As String = "3f2504e0-4f89-11d3-9a0c-0305e82c3301"

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ProfilerClient.Tests", Guid.NewGuid.ToString("N"))

    Friend Sub New()
        Directory.CreateDirectory(Folder)
        For Each Name As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(Name, Path.Combine(Folder, Path.GetFileName(Name)))
        Next
    End Sub

    Private Shared Function FindStubsBin(ByVal Folder As String) As String
        While Not Directory.Exists(Path.Combine(Folder, "stubs"))
            Folder = Path.GetDirectoryName(Folder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(Folder, "stubs", "bin")
    End Function

    ''' <summary>
    ''' Runs the program to its end and returns what it printed.
    ''' </summary>
    Friend Function Start(ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo("mono", "ProfilerClient.exe " & Arguments)
        Info.WorkingDirectory = Folder
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Info.EnvironmentVariables("PATH") = StubsBin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        Using Started As Process = Process.Start(Info)
            Dim Output As Threading.Tasks.Task(Of String) = Started.StandardOutput.ReadToEndAsync()
            If Not Started.WaitForExit(300000) Then Started.Kill()
            Return Output.Result
        End Using
    End Function

    ''' <summary>
    ''' Creates the scheduled task through the program and returns the task's file.
    ''' </summary>
    Friend Function CreateTask() As String
        Start(CustomerID & " createtasks")
        Xunit.Assert.True(WaitFor(Function() File.Exists(TaskFile)))
        Return File.ReadAllText(TaskFile)
    End Function

    Friend Function ReadLog(ByVal Name As String) As String
        Dim LogFile As String = Path.Combine(Folder, "Logs", Name)
        Return If(File.Exists(LogFile), File.ReadAllText(LogFile), "")
    End Function

    ''' <summary>
    ''' RunCommand does not wait for cmd.exe, so the tests wait, with a bound, for its effect.
    ''' </summary>
    Friend Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Deadline As Date = Now.AddSeconds(30)
        While Not Condition()
            If Now > Deadline Then Return False
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function

    Friend Shared Sub ClearStores()
        File.Delete(TaskFile)
        File.Delete(MsiLog)
    End Sub

End Class
