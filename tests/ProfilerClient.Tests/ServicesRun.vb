Imports System.IO

''' <summary>
''' Starts the stand-in of the profiler web services from stubs/bin on the port of src/App.config,
''' with a customers file that each test writes before it starts the program.
''' </summary>
Public Class ServicesRun
    Implements IDisposable

    Friend Shared ReadOnly ReportsFolder As String = Path.Combine(ProgramRun.StubsBin, "reports")
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ProfilerClient.Tests", Guid.NewGuid.ToString("N"))
    Private ReadOnly Server As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Write("")
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(ProgramRun.StubsBin, "ProfilerServices.exe") & """ """ & Path.Combine(Folder, "customers.xml") & """")
        Info.UseShellExecute = False
        Server = Process.Start(Info)
        Xunit.Assert.True(ProgramRun.WaitFor(AddressOf Listening))
    End Sub

    Private Shared Function Listening() As Boolean
        Try
            Using Client As New Net.Sockets.TcpClient("localhost", 18443)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the customers file with the credentials of src/App.config.
    ''' </summary>
    Friend Sub Write(ByVal Content As String)
        File.WriteAllText(Path.Combine(Folder, "customers.xml"), "<services user=""profiler"" password=""profiler-local"">" & Content & "</services>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub

End Class
