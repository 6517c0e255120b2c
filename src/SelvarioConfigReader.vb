' Answers yes-or-no configuration checks against the local machine: registry keys and values,
' files and directories, a file's age, BitLocker protection of drive C:, antivirus state from
' Windows Security Center through WMI, and the date of the latest successful Windows Update. Each
' function stands alone, shares no state and can be called in any order. Most wrap their work in
' Try/Catch and write the exception message to the application log. When no Return runs, they give
' back the Boolean default False, so a failed check and a negative result look the same to the
' caller.
Imports Microsoft.Win32
Imports System.IO
Imports System.Security
Imports System.Management

Friend Class SelvarioConfigReader
    
    ' -------------------------------------------------------------------------------------------
    ' --- The following are registry reader functions
    ' -------------------------------------------------------------------------------------------
    Protected Friend Function RegistryCurrentUserKeyExists(ByVal FullRegistryPath As String) As Boolean
        Try
            ' Opens the key read-only, relative to HKEY_CURRENT_USER, so FullRegistryPath must not
            ' start with a hive name; the handle is closed at once because only its existence
            ' matters.
            Dim rkey As RegistryKey = Registry.CurrentUser.OpenSubKey(FullRegistryPath, False)
            If Not (rkey Is Nothing) Then
                rkey.Close()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    Protected Friend Function RegistryValueExists(ByVal FullRegistryPath As String, ByVal Value As String) As Boolean
        Try
            ' My.Computer.Registry.GetValue expects the path to begin with a hive name such as
            ' HKEY_LOCAL_MACHINE; a missing key yields Nothing, and the Nothing default argument
            ' makes a missing value yield Nothing too.
            If Not My.Computer.Registry.GetValue(FullRegistryPath, Value, Nothing) Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    Protected Friend Function RegistryValueIsExpected(ByVal FullRegistryPath As String, ByVal Value As String, ByVal ExpectedValue As String) As Boolean
        Try
            If Not My.Computer.Registry.GetValue(FullRegistryPath, Value, Nothing) Is Nothing Then
                ' Compares the value's string form with ExpectedValue; on a mismatch the empty
                ' Then branch lets the function end without a Return, which gives False.
                If Not ExpectedValue = My.Computer.Registry.GetValue(FullRegistryPath, Value, Nothing).ToString Then
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    Protected Friend Function RegistryLocalMachineKeyExists(ByVal FullRegistryPath As String) As Boolean
        Try
            ' Same test as RegistryCurrentUserKeyExists, but relative to HKEY_LOCAL_MACHINE.
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(FullRegistryPath, False)
            If Not (rkey Is Nothing) Then
                rkey.Close()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    ' -------------------------------------------------------------------------------------------
    ' --- End registry reader functions
    ' -------------------------------------------------------------------------------------------
    ' -------------------------------------------------------------------------------------------
    ' --- The following are file system reader functions
    ' -------------------------------------------------------------------------------------------
    Protected Friend Function FSFileExists(ByVal FullFilePathWithFile As String) As Boolean
        Try
            If (My.Computer.FileSystem.FileExists(FullFilePathWithFile)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    Protected Friend Function FSDirectoryExists(ByVal FullDirectoryPath As String) As Boolean
        Try
            If (My.Computer.FileSystem.DirectoryExists(FullDirectoryPath)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function

    Protected Friend Function FSFileIsNotOlderThanDays(ByVal FullFilePathWithFile As String, ByVal Days As String) As Boolean
        Try
            ' A missing file fails the check and returns False.
            If (My.Computer.FileSystem.FileExists(FullFilePathWithFile)) Then
                Dim fi As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FullFilePathWithFile)
                ' With Days "7", a file last written exactly seven days ago or earlier returns
                ' False and a newer one returns True; a non-numeric Days makes CInt throw, which
                ' is logged and yields False.
                If (fi.LastWriteTime <= Now.AddDays(-CInt(Days))) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    ' -------------------------------------------------------------------------------------------
    ' --- End file system reader functions
    ' -------------------------------------------------------------------------------------------
    ' -------------------------------------------------------------------------------------------
    ' --- The following are wmi object readers
    ' -------------------------------------------------------------------------------------------
    Protected Friend Function GenericSecBitlockerActive() As Boolean
        Try
            ' Only the volume with drive letter C: is queried; if nothing matches or the query
            ' fails, the function returns False.
            Dim mSearcher As New System.Management.ManagementObjectSearcher("\\.\ROOT\CIMV2\Security\MicrosoftVolumeEncryption", "SELECT * FROM Win32_EncryptableVolume WHERE DriveLetter='C:'")
            Dim mObject As ManagementObject
            For Each mObject In mSearcher.Get()
                ' The first returned volume decides the result: ProtectionStatus "1" gives True,
                ' anything else gives False.
                If (mObject("ProtectionStatus").ToString = "1") Then
                    Return True
                Else
                    Return False
                End If
            Next
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
        Finally
        End Try
    End Function
    Protected Friend Function GenericRealTimeProtection() As Boolean
        Try
            Dim mObject As ManagementObject
            Dim mSearcher As New System.Management.ManagementObjectSearcher("\\.\ROOT\SecurityCenter2", "Select * from AntiVirusProduct")
            Dim rt As Boolean
            For Each mObject In mSearcher.Get()
                ' ProductState is read as text, and Hex converts that text to a number and then to
                ' hexadecimal digits, so a state whose hex form is "41000" yields that string.
                Dim hextouse As String = Hex(mObject.Properties("ProductState").Value.ToString)

                ' Characters two and three of the hex string are tested; for "41000" they are
                ' "10", so the first product whose pair is "10" or "11" ends the loop with True,
                ' while any other pair leaves rt at its default False.
                If (Mid(hextouse, 2, 2) = "10") Or (Mid(hextouse, 2, 2) = "11") Then
                    Return True
                Else
                    If (Mid(hextouse, 2, 2) = "00") Or (Mid(hextouse, 2, 2) = "01") Then
                        rt = False
                    End If
                End If
            Next
            Return rt
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
            Return False
        Finally
        End Try
    End Function
    Protected Friend Function GenericAntiVirusInformation() As Boolean
        Try
            Dim mObject As ManagementObject
            Dim mSearcher As New System.Management.ManagementObjectSearcher("\\.\ROOT\SecurityCenter2", "Select * from AntiVirusProduct")
            For Each mObject In mSearcher.Get()
                Dim hextouse As String = Hex(mObject.Properties("ProductState").Value.ToString)
                ' Only the first product is examined: the result is True when the last two hex
                ' digits are "00", as in "41000"; with no products the loop never runs and False
                ' is returned.
                Return (Right(hextouse, 2) = "00")
            Next
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
            Return False
        Finally
        End Try
    End Function
    ' -------------------------------------------------------------------------------------------
    ' --- End wmi object readers
    ' -------------------------------------------------------------------------------------------
    ' -------------------------------------------------------------------------------------------
    ' --- The following are OSWindowsUpdate readers
    ' -------------------------------------------------------------------------------------------
    Protected Friend Function GenericOSWindowsUpdateLastSuccessNewerThan(ByVal Days As String) As Boolean
        Dim cdt As Object
        ' The cutoff is computed before the Try, so a non-numeric Days raises an exception to the
        ' caller instead of being logged.
        Dim dt As DateTime = Now.AddDays(-CInt(Days))
        Try
            Dim entry As Object
            Dim upLast As Object
            Dim total As Object
            ' The Windows Update Agent is reached through late-bound COM, so member names on these
            ' objects are resolved only at run time.
            With CreateObject("Microsoft.Update.Session")
                With .CreateUpdateSearcher()
                    total = .GetTotalHistoryCount
                    ' Reads the whole update history, from index 0 through the total count.
                    upLast = .QueryHistory(0, total)
                End With
                ' cdt ends up holding the newest date of the history entries that succeeded
                ' (ResultCode 2); failed, aborted or unfinished ones do not count.
                For Each entry In upLast
                    If entry.ResultCode = 2 AndAlso entry.date > cdt Then
                        cdt = entry.date
                    End If
                Next
            End With
            ' With Days "30", the check passes only if the newest successful history entry is
            ' later than 30 days before now.
            If cdt > dt Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now & " : ERROR : " & ex.Message)
            Return False
        Finally
        End Try
    End Function
    ' -------------------------------------------------------------------------------------------
    ' --- End OSWindowsUpdate readers
    ' -------------------------------------------------------------------------------------------
End Class
