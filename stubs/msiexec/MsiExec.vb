Imports System.IO

' Stand-in for Windows' msiexec.exe, used by Updater under Mono. "/i PACKAGE [NAME=VALUE ...]"
' installs and "/x {PRODUCT-CODE}" removes, with /quiet. Each is recorded as a line in the store,
' msi/msiexec.log beside this program, so a run can see what was installed with which properties
' and what was removed. A package that does not exist fails with exit code 1619, as msiexec does.
Module MsiExec

    Function Main(ByVal Args As String()) As Integer
        Dim Action As String = ""
        Dim Target As String = ""
        Dim Properties As New List(Of String)
        For Index As Integer = 0 To Args.Length - 1
            Select Case LCase(Args(Index))
                Case "/i", "/x"
                    Action = LCase(Args(Index))
                    If Index < Args.Length - 1 Then Target = Args(Index + 1)
                    Index += 1
                Case "/quiet", "/qn"
                Case Else
                    If Args(Index).Contains("=") Then Properties.Add(Args(Index))
            End Select
        Next
        If Target = "" Then
            Console.Error.WriteLine("usage: msiexec.exe /i PACKAGE [NAME=VALUE ...] | /x {PRODUCT-CODE} [/quiet]")
            Return 1639
        End If
        If Action = "/i" AndAlso Not File.Exists(Target) Then
            Console.Error.WriteLine("This installation package could not be opened: " & Target)
            Return 1619
        End If
        Dim Store As String = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "msi")).FullName
        Dim Line As String = If(Action = "/i", "install ", "remove ") & Target
        If Properties.Count > 0 Then Line &= " " & String.Join(" ", Properties)
        File.AppendAllLines(Path.Combine(Store, "msiexec.log"), {Line})
        Return 0
    End Function

End Module
