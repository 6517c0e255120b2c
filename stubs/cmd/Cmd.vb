' Stand-in for Windows' cmd.exe, used by ProfilerBaseClass.RunCommand under Mono. "/c COMMANDLINE"
' runs the parts of the command line that & joins, one after the other, each by its program name
' with its arguments, and ends with the exit code of the last one.
Module Cmd

    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 2 OrElse LCase(Args(0)) <> "/c" Then
            Console.Error.WriteLine("usage: cmd.exe /c COMMANDLINE")
            Return 1
        End If
        ' Mono hands the arguments over split and unquoted; they are joined again the Windows way.
        Dim CommandLine As String = String.Join(" ", Args.Skip(1).Select(AddressOf Quote))
        Dim ExitCode As Integer = 0
        For Each Part As String In SplitOutsideQuotes(CommandLine, "&"c)
            Part = Trim(Part)
            If Part = "" Then Continue For
            Dim Program As String = SplitOutsideQuotes(Part, " "c)(0)
            Dim Info As New ProcessStartInfo(Program.Replace("""", ""), Part.Substring(Program.Length).Trim)
            Info.UseShellExecute = False
            Try
                Using Started As Process = Process.Start(Info)
                    Started.WaitForExit()
                    ExitCode = Started.ExitCode
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("'" & Program & "' is not recognized as an internal or external command: " & ex.Message)
                ExitCode = 9009
            End Try
        Next
        Return ExitCode
    End Function

    Private Function Quote(ByVal Arg As String) As String
        If Arg <> "" AndAlso Arg.IndexOfAny({" "c, vbTab(0), """"c}) < 0 Then Return Arg
        Return """" & Arg.Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Splits Text at each Separator that stands outside double quotes; \" does not end a quote.
    ''' </summary>
    Private Function SplitOutsideQuotes(ByVal Text As String, ByVal Separator As Char) As List(Of String)
        Dim Parts As New List(Of String)
        Dim Start As Integer = 0
        Dim Quoted As Boolean = False
        For Index As Integer = 0 To Text.Length - 1
            If Text(Index) = """"c AndAlso (Index = 0 OrElse Text(Index - 1) <> "\"c) Then
                Quoted = Not Quoted
            ElseIf Text(Index) = Separator AndAlso Not Quoted Then
                Parts.Add(Text.Substring(Start, Index - Start))
                Start = Index + 1
            End If
        Next
        Parts.Add(Text.Substring(Start))
        Return Parts
    End Function

End Module
