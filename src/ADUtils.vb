Imports System.Management
Imports System.DirectoryServices
Imports Microsoft.Win32
Class ADUtils
    Inherits ProfilerBaseClass

    ''' <summary>
    ''' Get the Primary User of this machine
    ''' </summary>
    ''' <returns>Username in DOMAIN\USERNAME format of the primary user on this machine</returns>
    ''' <remarks>We query the Security event logs and find out users who have logged in 
    ''' in the last 15 days. We filter these logins only for the interactive and unlock logins
    ''' and return the user with the most logons.</remarks>
    Protected Friend Function GetPrimaryUser() As String
        Try
            Dim loginEvents As New ArrayList()
            Dim ManagementObj As ManagementObject
            Dim ManagementObjSearcher As ManagementObjectSearcher
            Dim maxLogon As Integer
            Dim starttime As String = ManagementDateTimeConverter.ToDmtfDateTime(Now.AddDays(-15))
            Dim currUser As String
            ' Event 4624 is a successful logon; only those written in the last fifteen days are
            ' read.
            ManagementObjSearcher = New ManagementObjectSearcher("Select * from Win32_NTLogEvent Where Logfile = 'Security' and EventCode = 4624 and TimeWritten > '" & starttime & "'")
            Dim LogonEvents As ManagementObjectCollection = ManagementObjSearcher.Get
            For Each ManagementObj In LogonEvents
                Dim strStrings() As String = ManagementObj.Item("InsertionStrings")
                ' Insertion string 8 is the logon type: 2 is interactive, 7 is unlock. Network and
                ' service logons are skipped.
                If (strStrings(8) = 2 Or strStrings(8) = 7) Then
                    ' Insertion strings 6 and 5 are the target domain and user name, giving
                    ' DOMAIN\USERNAME.
                    loginEvents.Add(strStrings(6) + "\" + strStrings(5))
                End If
            Next
            LogonEvents.Dispose()
            ManagementObjSearcher.Dispose()
            Log("GetPrimaryUser(): Number of login events is " & loginEvents.Count.ToString, LogCategories.DebuggingLog, "")
            Dim loginList As New Dictionary(Of String, Integer)
            For Each users In loginEvents
                Dim userName As String = CType(users, String)
                If Not loginList.ContainsKey(userName) Then
                    loginList.Add(userName, 0)
                End If
                ' Counts logons per user, so three events for one user give a value of 3.
                loginList(userName) += 1
            Next
            Log("GetPrimaryUser(): Number of unique login events is " & loginList.Count.ToString, LogCategories.DebuggingLog, "")
            ' Get the user with max number of logins
            currUser = ""
            For Each kvp As KeyValuePair(Of String, Integer) In loginList
                ' The comparison is strict, so on a tie the first user in dictionary order keeps
                ' the place. Since maxLogon starts at 0, any counted user replaces the empty name.
                If maxLogon < (kvp.Value) Then
                    maxLogon = kvp.Value
                    currUser = kvp.Key
                    Log("GetPrimaryUser(): New PrimaryUser found, " & currUser, LogCategories.DebuggingLog, "")
                End If
            Next
            ' No qualifying logons were found, so the last logged-on user is taken instead.
            If Len(Trim(currUser)) = 0 Then
                ' Get the primary user from registry
                Log("GetPrimaryUser(): PrimaryUser needs to be retrieved from registry.", LogCategories.DebuggingLog, "")
                Dim localKey As RegistryKey = Registry.LocalMachine
                Dim primUserKey As RegistryKey = localKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI", False)
                currUser = CType(primUserKey.GetValue("LastLoggedOnUser"), String)
                primUserKey.Close()
            End If
            Log("GetPrimaryUser(): " & currUser, LogCategories.DebuggingLog, "")
            Return currUser
        Catch ex As Exception
            Log("Error in GetPrimaryUser(): " & ex.Message, LogCategories.ExceptionLog, "")
            ' Any failure, including in the fallback, yields an empty string instead of an
            ' exception.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Get the Active Directory container information
    ''' </summary>
    ''' <returns>Active Directory container where the computer is placed in</returns>
    ''' <remarks>Here we use the computer's position in the AD tree to identify its
    ''' container.</remarks>
    Protected Friend Function GetOUInformation() As String
        Try
            Dim objSysInfo, objComputer As Object
            objSysInfo = CreateObject("ADSystemInfo")
            Dim str As Object = objSysInfo.ComputerName()
            objComputer = GetObject("LDAP://" & str)
            Log("GetOUInformation(): " & objComputer.parent.ToString, LogCategories.DebuggingLog, "")
            ' Parent is the ADsPath of the container holding the computer object.
            Return objComputer.parent.ToString()
        Catch ex As Exception
            Log("Error in GetOUInformation(): " & ex.Message, LogCategories.ExceptionLog, "")
            Return ""
        End Try
    End Function
End Class
