Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Base of the profiler's workers: logging, settings, the report's checksum, storage and address,
''' and the scheduled task. Subclasses set their own log file names in their constructors.
''' </summary>
Friend Class ProfilerBaseClass

#Region "Enums"

    Protected Friend Enum LogCategories
        InformationLog
        DebuggingLog
        ExceptionLog
        ProfilerRegistryConnectorException
    End Enum

    Protected Friend Enum DeviceReturnValues
        Success
        Failure
    End Enum

#End Region

#Region "Properties"

    ''' <summary>
    ''' The version that the report states and the version query sends.
    ''' </summary>
    Protected Friend Const Version As String = "1.0.71"

    ''' <summary>
    ''' The one daily task that runs this program with the customer ID.
    ''' </summary>
    Private Const TaskName As String = "ProfilerClient"

    Protected Friend Property ExceptionLogFileName As String = "ProfilerException.log"
    Protected Friend Property InformationLogFileName As String = "ProfilerInformation.log"
    Protected Friend Property DebuggingLogFileName As String = "ProfilerDebugging.log"

    Protected Friend ReadOnly Property EndpointPrefix() As String
        Get
            Return My.Settings.EndpointPrefix
        End Get
    End Property

#End Region

#Region "Logging"

    ''' <summary>
    ''' Appends one line with the time and the message to FileName when one is given, else to the
    ''' category's file, in the Logs folder beside the program. Logging never throws.
    ''' </summary>
    Protected Friend Sub Log(ByVal Message As String, ByVal Category As LogCategories, Optional ByVal FileName As String = "")
        Try
            If Len(Trim(FileName)) = 0 Then
                Select Case Category
                    Case LogCategories.InformationLog
                        FileName = InformationLogFileName
                    Case LogCategories.DebuggingLog
                        FileName = DebuggingLogFileName
                    Case Else
                        FileName = ExceptionLogFileName
                End Select
            End If
            File.AppendAllText(Path.Combine(ProgramFolder("Logs"), FileName), Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & Message & vbCrLf)
        Catch
        End Try
    End Sub

    Protected Friend Sub LogRequest(ByVal Request As Object, ByVal Caller As String, ByVal Endpoint As ServiceModel.EndpointAddress)
        Log(Caller & ": " & Endpoint.Uri.ToString & ": " & ParameterHelper.returnSerializedXML(Request), LogCategories.DebuggingLog)
    End Sub

#End Region

#Region "Settings"

    Protected Friend Function GetUsernameForAuth() As String
        Return My.Settings.UsernameForAuth
    End Function

    Protected Friend Function GetPasswordForAuth() As String
        Return My.Settings.PasswordForAuth
    End Function

    Protected Friend Function IsUpdateAllowed() As Boolean
        Return My.Settings.UpdateAllowed
    End Function

    Protected Friend Function GetInstallationIDSetting() As String
        Return My.Settings.InstallationID
    End Function

    ''' <summary>
    ''' Gives this installation a new GUID the first time and keeps it from then on.
    ''' </summary>
    Protected Friend Sub CheckInstallationID()
        If Len(Trim(My.Settings.InstallationID)) = 0 Then
            My.Settings.InstallationID = Guid.NewGuid.ToString
            My.Settings.Save()
        End If
    End Sub

    Protected Friend Function GetNonActivatedCounter() As Integer
        Return My.Settings.NonActivatedCounter
    End Function

    Protected Friend Sub IncNonActivatedCounter()
        My.Settings.NonActivatedCounter += 1
        My.Settings.Save()
    End Sub

    Protected Friend Sub ZeroNonActivatedCounter()
        My.Settings.NonActivatedCounter = 0
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' A customer ID is valid when it is a GUID.
    ''' </summary>
    Protected Friend Function IsValidCustomerID(ByVal CustomerID As String) As Boolean
        Dim Parsed As Guid
        Return Guid.TryParse(CustomerID, Parsed)
    End Function

#End Region

#Region "Report"

    ''' <summary>
    ''' SHA-256 of the text's UTF-8 bytes as lower-case hex.
    ''' </summary>
    Protected Friend Function GetChecksum(ByVal Text As String) As String
        Using SHA256 As SHA256 = SHA256Managed.Create()
            Return BitConverter.ToString(SHA256.ComputeHash(Encoding.UTF8.GetBytes(Text))).Replace("-", "").ToLower
        End Using
    End Function

    ''' <summary>
    ''' Writes the report into the Reports folder beside the program.
    ''' </summary>
    Protected Friend Sub StoreXML(ByVal FileName As String, ByVal XML As String)
        Try
            File.WriteAllText(Path.Combine(ProgramFolder("Reports"), FileName), XML)
        Catch ex As Exception
            Log("Error in StoreXML(): " & ex.Message, LogCategories.ExceptionLog)
        End Try
    End Sub

    ''' <summary>
    ''' The upload address for a report whose root element carries a valid CustomerID, else "".
    ''' Only the root element's start tag is read.
    ''' </summary>
    Protected Friend Function GetReportingURL(ByVal XML As String) As String
        Try
            Using Reader As XmlReader = XmlReader.Create(New StringReader(XML))
                Reader.MoveToContent()
                If IsValidCustomerID(Reader.GetAttribute("CustomerID")) Then
                    Return EndpointPrefix & "/profilerclient/v107/profilerreport"
                End If
            End Using
        Catch ex As Exception
            Log("Error in GetReportingURL(): " & ex.Message, LogCategories.ExceptionLog)
        End Try
        Return ""
    End Function

#End Region

#Region "Commands and tasks"

    ''' <summary>
    ''' Starts cmd.exe /c Command with no window and does not wait for it.
    ''' </summary>
    Protected Friend Sub RunCommand(ByVal Command As String)
        Log("RunCommand(): " & Command, LogCategories.DebuggingLog)
        Dim Info As New ProcessStartInfo("cmd.exe", "/c " & Command)
        Info.UseShellExecute = False
        Info.CreateNoWindow = True
        Info.WindowStyle = ProcessWindowStyle.Hidden
        Process.Start(Info)
    End Sub

    Protected Friend Sub CreateTasks(ByVal CustomerID As String)
        Dim ProgramPath As String = Reflection.Assembly.GetExecutingAssembly().Location
        RunCommand("schtasks.exe /create /tn " & TaskName & " /tr ""\""" & ProgramPath & "\"" " & CustomerID & """ /sc daily /st " & RandomTimeOfDay() & " /f")
    End Sub

    Protected Friend Sub DeleteTasks()
        RunCommand("schtasks.exe /delete /tn " & TaskName & " /f")
    End Sub

    Protected Friend Sub UpdateNextTask()
        RunCommand("schtasks.exe /change /tn " & TaskName & " /st " & RandomTimeOfDay())
    End Sub

    Protected Friend Sub UpdateNextTaskPlus10()
        RunCommand("schtasks.exe /change /tn " & TaskName & " /st " & Now.AddMinutes(10).ToString("HH:mm"))
    End Sub

    Private Function RandomTimeOfDay() As String
        Dim Generator As New Random
        Return Format(Generator.Next(24), "00") & ":" & Format(Generator.Next(60), "00")
    End Function

    ''' <summary>
    ''' A folder beside the program, created when missing.
    ''' </summary>
    Private Function ProgramFolder(ByVal Name As String) As String
        Return Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Name)).FullName
    End Function

#End Region

End Class
