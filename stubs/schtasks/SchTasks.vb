Imports System.IO

' Stand-in for Windows' schtasks.exe, used by ProfilerBaseClass's task members under Mono.
' /create, /change and /delete with /tn, /tr, /sc, /st and /f work on a store of tasks: the folder
' "tasks" beside this program, with one file per task that holds its name, command, schedule and
' start time. As schtasks does, /create of an existing task without /f, and /change or /delete of
' a missing task, fail with a message and exit code 1.
Module SchTasks

    Private ReadOnly Switches As String() = {"create", "change", "delete", "f"}

    Function Main(ByVal Args As String()) As Integer
        Dim Options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim Index As Integer = 0
        While Index < Args.Length
            Dim Name As String = Args(Index).TrimStart("/"c, "-"c)
            If Switches.Contains(Name.ToLower) OrElse Index = Args.Length - 1 Then
                Options(Name) = ""
            Else
                Index += 1
                Options(Name) = Args(Index)
            End If
            Index += 1
        End While
        If Not Options.ContainsKey("tn") Then Return Fail("The option /tn is missing.")

        Dim Store As String = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tasks")).FullName
        Dim TaskFile As String = Path.Combine(Store, Options("tn").Trim("\"c) & ".task")
        If Options.ContainsKey("create") Then
            If File.Exists(TaskFile) AndAlso Not Options.ContainsKey("f") Then Return Fail("Cannot create a file when that file already exists.")
            If Not Options.ContainsKey("tr") OrElse Not Options.ContainsKey("sc") Then Return Fail("The options /tr and /sc are needed.")
            If Not Options.ContainsKey("st") Then Options("st") = Now.ToString("HH:mm")
            Save(TaskFile, Options("tn"), Options("tr"), Options("sc"), Options("st"))
            Console.WriteLine("SUCCESS: The scheduled task """ & Options("tn") & """ has successfully been created.")
            Return 0
        End If
        If Not File.Exists(TaskFile) Then Return Fail("The system cannot find the file specified.")
        If Options.ContainsKey("delete") Then
            File.Delete(TaskFile)
            Console.WriteLine("SUCCESS: The scheduled task """ & Options("tn") & """ was successfully deleted.")
            Return 0
        End If
        If Options.ContainsKey("change") Then
            Dim Task As Dictionary(Of String, String) = File.ReadAllLines(TaskFile).ToDictionary(Function(Line) Line.Split("="c)(0), Function(Line) Line.Substring(Line.IndexOf("="c) + 1))
            For Each Key As String In {"tr", "sc", "st"}
                If Not Options.ContainsKey(Key) Then Options(Key) = Task(Key)
            Next
            Save(TaskFile, Options("tn"), Options("tr"), Options("sc"), Options("st"))
            Console.WriteLine("SUCCESS: The parameters of scheduled task """ & Options("tn") & """ have been changed.")
            Return 0
        End If
        Return Fail("Give /create, /change or /delete.")
    End Function

    Private Sub Save(ByVal TaskFile As String, ByVal Name As String, ByVal Command As String, ByVal Schedule As String, ByVal StartTime As String)
        File.WriteAllLines(TaskFile, {"tn=" & Name, "tr=" & Command, "sc=" & Schedule, "st=" & StartTime})
    End Sub

    Private Function Fail(ByVal Message As String) As Integer
        Console.Error.WriteLine("ERROR: " & Message)
        Return 1
    End Function

End Module
