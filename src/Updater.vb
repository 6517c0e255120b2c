Imports System.ServiceModel
Imports ProfilerClient.ProfilerClientVersionQuery
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Queries the version service, downloads a differing package, checks its hash, and reinstalls the
''' client through msiexec.
''' </summary>
Friend Class Updater
    Inherits ProfilerBaseClass

#Region "Private Methods"

    ''' <summary>
    ''' Hashes the file with SHA-256 and builds hex with "X2". Each byte gives two uppercase digits,
    ''' for example 10 gives "0A", which ToLower makes "0a", so a 32-byte digest yields 64
    ''' characters. The comparison ignores case.
    ''' </summary>
    Private Function ValidateNewPackage(ByVal FileName As String, ByVal Checksum As String) As Boolean
        Try
            Dim SHA256 As SHA256 = SHA256Managed.Create()

            Dim Stream As FileStream = File.OpenRead(FileName)
            Stream.Position = 0
            Dim HashValue As [Byte]() = SHA256.ComputeHash(Stream)
            Stream.Close()

            Dim HexString As String = ""
            For i As Integer = 0 To HashValue.Length - 1
                HexString += HashValue(i).ToString("X2")
            Next

            Log("ValidateNewPackage(): " & HexString.ToLower, LogCategories.DebuggingLog, "")

            If HexString.ToLower = Checksum.ToLower Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Log("Error in ValidateNewPackage(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Boolean result only reports whether the query succeeded. The findings come back through
    ''' the ByRef arguments, which keep the caller's values if an exception occurs.
    ''' </summary>
    Private Function CheckForNewVersion(ByVal CustomerID As String, ByRef NewVersionExists As Boolean, ByRef NewVersionNumber As String, ByRef NewVersionChecksum As String, ByRef NewVersionURL As String, ByRef NewVersionUpdateInfo As String) As Boolean
        Try
            Dim InstallationID As String = GetInstallationIDSetting()
            Dim CurrentVersion As String = Version
            Dim OS As String = Environment.OSVersion.ToString
            Dim Framework As String = Environment.Version.ToString

            ' Transport mode means HTTPS. Basic credentials are sent with the username and
            ' password set on ClientCredentials below.
            Dim binding As New BasicHttpBinding(BasicHttpSecurityMode.Transport)
            binding.Name = "BasicHttpBinding_Profiler"
            binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Basic
            Dim endpoint As New EndpointAddress(EndpointPrefix & "/profilerclient/v107/profilerversionquery")
            Dim serviceClient As New profilerClientVersionQueryPortTypeClient(binding, endpoint)

            Dim Request As New ProfilerClientVersionQueryRequestType
            Dim Response As New ProfilerClientVersionQueryResponseType

            Request.CustomerID = CustomerID
            Request.Framework = Framework
            Request.OS = OS
            Request.InstallationID = InstallationID
            Request.VersionNumber = CurrentVersion
            serviceClient.ClientCredentials.UserName.UserName = GetUsernameForAuth()
            serviceClient.ClientCredentials.UserName.Password = GetPasswordForAuth()
            LogRequest(Request, "ProfilerClient.Updater.CheckForNewVersion", endpoint)
            Response = serviceClient.profilerClientVersionQuery(Request)

            ' This is plain inequality, not a greater-than test. Any differing string counts as
            ' new, including one older than the running version.
            NewVersionExists = (Response.Version <> CurrentVersion)
            NewVersionNumber = Response.Version
            NewVersionChecksum = Response.Checksum
            NewVersionURL = Response.Url
            NewVersionUpdateInfo = Response.UpdateInfo

            Log("CheckForNewVersion(): NewVersionExists: " & NewVersionExists.ToString, LogCategories.DebuggingLog, "")
            Log("CheckForNewVersion(): NewVersionNumber: " & NewVersionNumber, LogCategories.DebuggingLog, "")
            Log("CheckForNewVersion(): NewVersionChecksum: " & NewVersionChecksum, LogCategories.DebuggingLog, "")
            Log("CheckForNewVersion(): NewVersionURL: " & NewVersionURL, LogCategories.DebuggingLog, "")
            Log("CheckForNewVersion(): NewVersionUpdateInfo: " & NewVersionUpdateInfo, LogCategories.DebuggingLog, "")

            Return True
        Catch ex As Exception
            Log("Error in CheckForNewVersion(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

    Private Function DownloadNewVersion(ByVal NewVersionURL As String, ByRef FileName As String) As Boolean
        Try
            ' A new GUID file name in the temp folder keeps each download from overwriting an
            ' earlier one.
            FileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid.ToString & ".msi")
            Try
                Dim wc As New WebClient
                wc.DownloadFile(NewVersionURL, FileName)
            Catch ex As Exception
                Log("DownloadNewVersion(): " & ex.Message, LogCategories.DebuggingLog, "")
                ' Clears FileName, so a failed download hands back no path for the caller to
                ' validate or delete.
                FileName = ""
                Return False
            End Try
            Return True
        Catch ex As Exception
            Log("Error in DownloadNewVersion(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

#End Region


#Region "Internal Methods"

    Protected Friend Function Update(ByVal CustomerID As String) As Boolean
        Try
            Dim NewVersionExists As Boolean = False
            Dim NewVersionNumber As String = ""
            Dim NewVersionChecksum As String = ""
            Dim NewVersionURL As String = ""
            Dim NewVersionUpdateInfo As String = ""
            ' The return value is ignored. A failed query leaves NewVersionExists False, so no
            ' update is attempted.
            CheckForNewVersion(CustomerID, NewVersionExists, NewVersionNumber, NewVersionChecksum, NewVersionURL, NewVersionUpdateInfo)
            If NewVersionExists Then
                Dim FileName As String = ""
                If DownloadNewVersion(NewVersionURL, FileName) Then
                    If ValidateNewPackage(FileName, NewVersionChecksum) Then
                        Log("Update(): Let's update the version..", LogCategories.InformationLog, "")
                        Dim Command As String = ""
                        ' Double quotes are removed from the customer ID so it cannot end the
                        ' quoted property early; for example, ab"c becomes abc. The command
                        ' removes the installed product by its code, then installs the downloaded
                        ' package quietly.
                        Command = "msiexec.exe /x {E5F07292-91FF-41B8-BD67-F9B50CC5E0A9} /quiet&msiexec.exe /i """ & FileName & """ /quiet CUSTOMERID=""" & Replace(CustomerID, """", "") & """"
                        RunCommand(Command)
                        ' End stops the process right after this, so Return True is reached only
                        ' when no install was started.
                        Me.UpdateNextTaskPlus10()
                        End
                    Else
                        ' A package whose hash does not match is deleted. One that failed to
                        ' download leaves no path to delete.
                        File.Delete(FileName)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Log("Error in Update(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

    Protected Friend Function Uninstall() As Boolean
        Try
            ' Scheduled tasks are deleted before the product uninstall is started. End then
            ' terminates the process, so neither Return below is reached on the normal path.
            DeleteTasks()
            Dim Command As String = ""
            Command = "msiexec.exe /x {E5F07292-91FF-41B8-BD67-F9B50CC5E0A9} /quiet"
            RunCommand(Command)
            End
            Return False
        Catch ex As Exception
            Log("Error in Uninstall(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

#End Region


End Class
