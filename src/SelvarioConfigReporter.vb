' Stores each configuration check's outcome as a "True" or "False" value under a reporting key in
' HKEY_LOCAL_MACHINE, named by the check's GUID. The first report in a process clears and
' recreates that key, so results from earlier runs are dropped.
Imports Microsoft.Win32
Imports System.Security

Friend Class SelvarioConfigReporter

    ''' <summary>
    ''' Shared by all instances and set only after every key call succeeds, so a failed setup is
    ''' retried on the next report.
    ''' </summary>
    Protected Friend Shared RegistryInitialized As Boolean

    Protected Friend Sub ReportConfigInformation(
                                            ByVal OrganisationID As String, _
                                            ByVal ComputerGUID As String, _
                                            ByVal ConfigGUID As String, _
                                            ByVal State As Boolean, _
                                            ByVal NoUserInformation As Boolean
        )
        ' When NoUserInformation is True, nothing is written and the key setup is skipped.
        If NoUserInformation Then
            Exit Sub
        Else
            If Not RegistryInitialized = True Then
                CheckSelvarioRegistryKeys()
            End If
            WriteLocalReportingInfo(ConfigGUID, State)
        End If
    End Sub

    Private Sub WriteLocalReportingInfo(ByVal ConfigGUID As String, ByVal State As Boolean)
        Try
            ' Writing under HKEY_LOCAL_MACHINE needs administrative rights; a failure is only
            ' logged.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\drataTro\ConfigChecker\Reporting", ConfigGUID.ToString, State.ToString)
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        End Try
    End Sub

    Private Sub CheckSelvarioRegistryKeys()
        Try
            My.Computer.Registry.LocalMachine.CreateSubKey("SYSTEM\drataTro")
            My.Computer.Registry.LocalMachine.CreateSubKey("SYSTEM\drataTro\ConfigChecker")
            ' Passing False means no exception when the key is absent; the key is then recreated
            ' empty.
            My.Computer.Registry.LocalMachine.DeleteSubKey("SYSTEM\drataTro\ConfigChecker\Reporting", False)
            My.Computer.Registry.LocalMachine.CreateSubKey("SYSTEM\drataTro\ConfigChecker\Reporting")
            RegistryInitialized = True
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        End Try
    End Sub
End Class
