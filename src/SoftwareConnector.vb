Imports Microsoft.Win32
Imports System.Management

''' <summary>
''' Lists installed software from the Uninstall keys under HKEY_LOCAL_MACHINE on the machine running
''' this code. Host appears only in log text and log file names.
''' </summary>
Friend Class SoftwareConnector
    Inherits ProfilerBaseClass

#Region "Private Methods"

    ''' <summary>
    ''' The caption is the value name with ends trimmed and all spaces removed, so " Display Version
    ''' " becomes "DisplayVersion". The subkey is reopened for every value.
    ''' </summary>
    Private Function GetItemData(ByVal Host As String, ByVal KeyName As String, ByVal SubKey As String, ByVal ValueName As String, ByVal UniqueID As String) As PropertyPair
        Try
            Dim PP As New PropertyPair
            PP.Caption = Replace(Trim(ValueName), " ", "")
            Dim RK As RegistryKey
            RK = Registry.LocalMachine.OpenSubKey(KeyName & SubKey, False)
            ' GetValue returns Nothing for a missing value, so ToString throws. The Catch then
            ' logs the error and returns Nothing.
            PP.Value = Trim(RK.GetValue(ValueName).ToString)
            RK.Close()

            Return PP
        Catch ex As Exception
            ' Errors go to a file per host and ID. For example, host "srv1" and ID "7" give
            ' ProfilerRegistryConnectorException_srv1_7.log.
            Log("Error in GetItemData(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, LogCategories.ProfilerRegistryConnectorException, "ProfilerRegistryConnectorException_" & Host & "_" & UniqueID & ".log")
            Return Nothing
        End Try
    End Function

    Private Function GetSoftwareItem(ByVal Host As String, ByVal KeyName As String, ByVal SubKey As String, ByVal UniqueID As String) As PropertyPairs
        Try
            Dim PPs As New PropertyPairs
            ' The path is plain concatenation, so KeyName must end in a backslash, as both paths
            ' passed by GetSoftWares do.
            Dim RK As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyName & SubKey, False)

            Dim PP As New PropertyPair
            ' The first two pairs record the parent path and the subkey name. One pair per
            ' registry value follows them.
            PP.Caption = "RegistryKeyPath"
            PP.Value = KeyName
            PPs.Items.Add(PP)

            Dim PP2 As New PropertyPair
            PP2.Caption = "RegistryKeyName"
            PP2.Value = SubKey
            PPs.Items.Add(PP2)

            For Each item In RK.GetValueNames
                Dim Reading As PropertyPair = GetItemData(Host, KeyName, SubKey, item, UniqueID)
                ' A failed read returns Nothing, which is added to the list unchanged.
                PPs.Items.Add(Reading)
            Next

            RK.Close()

            Return PPs
        Catch ex As Exception
            Log("Error in GetSoftwareItem(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, LogCategories.ProfilerRegistryConnectorException, "ProfilerRegistryConnectorException_" & Host & "_" & UniqueID & ".log")
            ' Any failure, such as a subkey that can't be opened, discards the pairs already built
            ' and returns an empty set.
            Return New PropertyPairs
        End Try
    End Function

    Private Sub GetSoftwareItems(ByVal Host As String, ByVal KeyPath As String, ByRef Data As DataContainer, ByVal UniqueID As String)
        Try
            Dim RK As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath, False)
            ' Each subkey becomes one PropertyPairs in Data. If a failure happens partway, the
            ' entries added earlier stay in Data.
            For Each item As String In RK.GetSubKeyNames
                Dim PPs As PropertyPairs = GetSoftwareItem(Host, KeyPath, item, UniqueID)
                Data.Items.Add(PPs)
            Next
            RK.Close()
        Catch ex As Exception
            Log("Error in GetSoftwareItems(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, LogCategories.ProfilerRegistryConnectorException, "ProfilerRegistryConnectorException_" & Host & "_" & UniqueID & ".log")
        End Try
    End Sub

#End Region


#Region "Public Methods"

    Public Function GetSoftWares(ByVal Host As String, ByVal UniqueID As String) As DataContainer
        Try
            Dim Readings As New DataContainer
            GetSoftwareItems(Host, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\", Readings, UniqueID)
            ' The 32-bit registry view is read into the same container, so software listed in both
            ' views appears twice.
            GetSoftwareItems(Host, "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\", Readings, UniqueID)
            If Not IsNothing(Readings) Then
                Return Readings
            End If
            Return New DataContainer
        Catch ex As Exception
            Log("Error in GetSoftwares(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, LogCategories.ProfilerRegistryConnectorException, "ProfilerRegistryConnectorException_" & Host & "_" & UniqueID & ".log")
            Return New DataContainer
        End Try
    End Function

#End Region


End Class
