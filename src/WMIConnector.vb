' Collects inventory from remote Windows hosts over WMI in three ways: a generic class query, a
' filtered installed-product query, and a software list read from the registry through the
' registry provider's methods. Each result object or registry subkey becomes one PropertyPairs of
' caption/value strings appended to a DataContainer. The software path runs GetSoftWares, then
' GetSoftwareItems once per uninstall key, GetSoftwareItem once per subkey and GetItemData once
' per value. Errors go to per-host log files chosen by reassigning the log file names inherited
' from ProfilerBaseClass, so those names are shared state that persists on the instance between
' calls.
Imports System.Management
Imports Microsoft.Win32

Class WMIConnector
    Inherits ProfilerBaseClass

    ''' <summary>
    ''' Default log file names; the query methods replace the debugging and exception names with
    ''' host- and UniqueID-specific ones.
    ''' </summary>
    Public Sub New()
        ExceptionLogFileName = "ProfilerWMIConnectorException.log"
        InformationLogFileName = "ProfilerWMIConnectorInformation.log"
        DebuggingLogFileName = "ProfilerWMIConnectorDebugging.log"
    End Sub

    ''' <summary>
    ''' Runs SELECT * on ClassName in Host's root\cimv2 and returns one PropertyPairs per result
    ''' object. Errors never escape: the failure is logged, ";ClassName=message" is appended to
    ''' ErrMsg and an empty container is returned. ThisIsTrueOnlyIfSuccess is only ever set to True,
    ''' so the caller must start it at False to detect a failure.
    ''' </summary>
    Protected Friend Function ExecProfilerQuery(ByVal Host As String,
                                                ByVal ClassName As String,
                                                ByVal UniqueID As String,
                                                ByRef ErrMsg As String,
                                                ByRef ThisIsTrueOnlyIfSuccess As Boolean) As DataContainer

        Dim Data As New DataContainer
        Try
            ' For Host "srv1" and UniqueID "42" this becomes
            ' ProfilerWMIConnectorDebugging_srv1_42.log, and it stays set for later calls on this
            ' instance.
            DebuggingLogFileName = "ProfilerWMIConnectorDebugging_" & Host & "_" & UniqueID & ".log"
            Dim objOptions As ConnectionOptions = New ConnectionOptions
            Dim objQuery As ObjectQuery = New ObjectQuery
            ' Impersonate runs the remote query under the caller's identity; Packet authentication
            ' is applied per packet rather than only when connecting.
            With objOptions
                .Impersonation = System.Management.ImpersonationLevel.Impersonate
                .Authentication = System.Management.AuthenticationLevel.Packet
            End With

            Dim objScope As System.Management.ManagementScope = New System.Management.ManagementScope("\\" & Host & "\root\cimv2", objOptions)
            objQuery = New System.Management.ObjectQuery("SELECT * from " & ClassName)
            Dim objSearch As ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(objScope, objQuery)
            Dim objSearchResults As System.Management.ManagementObjectCollection = objSearch.Get()

            ' The property list comes from the class definition at the default local scope, not
            ' from Host, with amended qualifiers requested. Rows still come from Host, so a
            ' property missing there fails the lookup below and yields an empty value.
            Dim objClass As New System.Management.ManagementClass(ClassName)
            objClass.Options.UseAmendedQualifiers = True
            Dim objProperties As PropertyDataCollection = objClass.Properties

            ' Every row gets one pair per class property, in the class's property order, even when
            ' a read fails, because the add sits in Finally.
            For Each objResultItem As ManagementObject In objSearchResults
                Dim pairs As New PropertyPairs
                For Each ptDataItem As PropertyData In objProperties
                    Dim p As New PropertyPair
                    p.Caption = ptDataItem.Name
                    Try
                        If Not IsArray(objResultItem(ptDataItem.Name.ToString)) Then
                            p.Value = objResultItem(ptDataItem.Name.ToString)
                        Else
                            p.Value = ""
                            For Each SubItem As String In objResultItem(ptDataItem.Name.ToString)
                                p.Value = p.Value & SubItem & vbTab
                            Next
                            If Len(p.Value) > 0 Then p.Value = Left(p.Value, Len(p.Value) - 1)
                        End If
                    Catch
                        p.Value = ""
                    Finally
                        pairs.Items.Add(p)
                    End Try
                Next
                Data.Items.Add(pairs)
            Next

            objScope = Nothing
            objOptions = Nothing
            objSearch.Dispose()
            objSearchResults.Dispose()
            objClass.Dispose()
            objQuery = Nothing
            ThisIsTrueOnlyIfSuccess = True
            Return Data
        Catch ex As Exception
            ExceptionLogFileName = "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log"
            Log("Error in ExecProfilerQuery(): " & Host & ", " & UniqueID & ", " & ClassName & ", err=" & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            ' Messages accumulate across calls: starting from "", failures on classes A and B give
            ' ";A=msgA;B=msgB".
            ErrMsg = ErrMsg & ";" & ClassName & "=" & ex.Message
            Return New DataContainer
        End Try
    End Function


    ''' <summary>
    ''' Same query pattern as ExecProfilerQuery, fixed to WIN32_Product and keeping only eight
    ''' properties. Unlike ExecProfilerQuery it writes nothing to the exception log on failure; it
    ''' only appends ";WIN32_Product=message" to ErrMsg and returns an empty container.
    ''' </summary>
    Protected Friend Function GetProducts(ByVal Host As String,
                                          ByVal UniqueID As String,
                                          ByRef ErrMsg As String,
                                          ByRef ThisIsTrueOnlyIfSuccess As Boolean) As DataContainer

        Dim Data As New DataContainer
        Try
            DebuggingLogFileName = "ProfilerWMIConnectorDebugging_" & Host & "_" & UniqueID & ".log"
            Dim objOptions As ConnectionOptions = New ConnectionOptions
            Dim objQuery As ObjectQuery = New ObjectQuery
            With objOptions
                .Impersonation = System.Management.ImpersonationLevel.Impersonate
                .Authentication = System.Management.AuthenticationLevel.Packet
            End With

            Dim objScope As System.Management.ManagementScope = New System.Management.ManagementScope("\\" & Host & "\root\cimv2", objOptions)
            objQuery = New System.Management.ObjectQuery("SELECT * from WIN32_Product")
            Dim objSearch As ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(objScope, objQuery)
            Dim objSearchResults As System.Management.ManagementObjectCollection = objSearch.Get()

            Dim objClass As New System.Management.ManagementClass("WIN32_Product")
            objClass.Options.UseAmendedQualifiers = True
            Dim objProperties As PropertyDataCollection = objClass.Properties

            For Each objResultItem As ManagementObject In objSearchResults
                Dim pairs As New PropertyPairs
                For Each ptDataItem As PropertyData In objProperties
                    ' Names are lower-cased and trimmed before comparison, so matching ignores
                    ' case; kept pairs appear in the class's property order, not in the order
                    ' listed here.
                    If Trim(LCase(ptDataItem.Name.ToString)) = "installdate" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "installlocation" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "productid" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "regcompany" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "regowner" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "name" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "vendor" _
                        Or Trim(LCase(ptDataItem.Name.ToString)) = "version" Then

                        Dim p As New PropertyPair
                        p.Caption = ptDataItem.Name
                        Try
                            ' Same tab joining and blank-on-failure handling as in
                            ' ExecProfilerQuery.
                            If Not IsArray(objResultItem(ptDataItem.Name.ToString)) Then
                                p.Value = objResultItem(ptDataItem.Name.ToString)
                            Else
                                p.Value = ""
                                For Each SubItem As String In objResultItem(ptDataItem.Name.ToString)
                                    p.Value = p.Value & SubItem & vbTab
                                Next
                                If Len(p.Value) > 0 Then p.Value = Left(p.Value, Len(p.Value) - 1)
                            End If
                        Catch
                            p.Value = ""
                        Finally
                            pairs.Items.Add(p)
                        End Try
                    End If

                Next
                Data.Items.Add(pairs)
            Next

            objScope = Nothing
            objOptions = Nothing
            objSearch.Dispose()
            objSearchResults.Dispose()
            objQuery = Nothing
            ThisIsTrueOnlyIfSuccess = True
            Return Data
        Catch ex As Exception
            ExceptionLogFileName = "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log"
            ErrMsg = ErrMsg & ";WIN32_Product=" & ex.Message
            Return New DataContainer
        End Try
    End Function


    ''' <summary>
    ''' Reads one string value from HKEY_LOCAL_MACHINE at KeyName joined directly to SubKey through
    ''' the registry provider's GetStringValue, and returns it as a pair captioned Caption. KeyName
    ''' must end with a backslash, as the callers' key paths do. objManagementBaseObject is
    ''' overwritten twice and ends as the method's output object, so the caller's variable holds the
    ''' last call's result. Errors are logged and rethrown wrapped, which aborts the enclosing
    ''' software entry.
    ''' </summary>
    Private Function GetItemData(ByVal Host As String,
                                 ByVal KeyName As String,
                                 ByVal SubKey As String,
                                 ByVal ItemName As String,
                                 ByVal Caption As String,
                                 ByVal UniqueID As String,
                                 ByRef objManagementClass As System.Management.ManagementClass,
                                 ByRef objManagementBaseObject As System.Management.ManagementBaseObject) As PropertyPair

        Try
            objManagementBaseObject = objManagementClass.GetMethodParameters("GetStringValue")
            ' hDefKey 0x80000002 is HKEY_LOCAL_MACHINE, passed as a Long: without the L suffix the
            ' literal is a negative Integer.
            objManagementBaseObject.SetPropertyValue("hDefKey", &H80000002L)
            objManagementBaseObject.SetPropertyValue("sSubKeyName", KeyName & SubKey)
            objManagementBaseObject.SetPropertyValue("sValueName", ItemName)
            System.Threading.Thread.Sleep(5)
            objManagementBaseObject = objManagementClass.InvokeMethod("GetStringValue", objManagementBaseObject, Nothing)
            System.Threading.Thread.Sleep(5)
            Dim s As String
            ' A value GetStringValue cannot return leaves sValue as Nothing, which becomes ""
            ' rather than an error.
            If Not IsNothing(objManagementBaseObject("sValue")) Then
                s = objManagementBaseObject("sValue").ToString
            Else
                s = ""
            End If

            Dim p As New PropertyPair
            p.Caption = Caption
            p.Value = s
            Return p
        Catch ex As Exception
            Log("Error in GetItemData(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog, "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log")
            Throw New Exception("An exception has occurred in GetItemData(): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds one software entry from four registry values, renaming DisplayName to Name and
    ''' DisplayVersion to Version, always in the order Name, Version, InstallDate, Publisher. If any
    ''' read throws, the partial entry is dropped and the exception is rethrown to GetSoftwareItems.
    ''' </summary>
    Private Function GetSoftwareItem(ByVal Host As String,
                                     ByVal KeyName As String,
                                     ByVal SubKey As String,
                                     ByVal UniqueID As String,
                                     ByRef objManagementClass As System.Management.ManagementClass,
                                     ByRef objManagementBaseObject As System.Management.ManagementBaseObject) As PropertyPairs

        Dim ps As New PropertyPairs
        Try
            ps.Items.Add(GetItemData(Host, KeyName, SubKey, "DisplayName", "Name", UniqueID, objManagementClass, objManagementBaseObject))
            ps.Items.Add(GetItemData(Host, KeyName, SubKey, "DisplayVersion", "Version", UniqueID, objManagementClass, objManagementBaseObject))
            ps.Items.Add(GetItemData(Host, KeyName, SubKey, "InstallDate", "InstallDate", UniqueID, objManagementClass, objManagementBaseObject))
            ps.Items.Add(GetItemData(Host, KeyName, SubKey, "Publisher", "Publisher", UniqueID, objManagementClass, objManagementBaseObject))

            Return ps
        Catch ex As Exception
            Log("Error in GetSoftwareItem(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog, "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log")
            Throw New Exception("An exception has occurred in GetSoftwareItem(): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Lists the subkeys of KeyPath under HKEY_LOCAL_MACHINE via the registry provider in Host's
    ''' root\default namespace and appends one entry per subkey to Data. Nothing is thrown:
    ''' connection or enumeration errors are logged and swallowed, leaving Data with whatever was
    ''' added before the error.
    ''' </summary>
    Private Sub GetSoftwareItems(ByVal Host As String,
                                 ByVal KeyPath As String,
                                 ByRef Data As DataContainer,
                                 ByVal UniqueID As String)

        Dim objManagementBaseObject As System.Management.ManagementBaseObject
        Dim objManagementClass As System.Management.ManagementClass
        Dim objManagementScope As System.Management.ManagementScope

        Try
            objManagementScope = New System.Management.ManagementScope
            ' The fixed pauses add up: eight 25 ms sleeps before the loop, 45 ms per subkey (5
            ' here plus 10 in each of four GetItemData calls) and 75 ms in Finally, so 100 subkeys
            ' cost about 0.2 + 4.5 + 0.075, roughly 4.8 s, of sleeping alone.
            System.Threading.Thread.Sleep(25)
            objManagementScope.Path.Server = Host
            objManagementScope.Path.NamespacePath = "root\default"
            ' EnablePrivileges and Impersonate let the provider act with the caller's identity and
            ' privileges on Host.
            objManagementScope.Options.EnablePrivileges = True
            objManagementScope.Options.Impersonation = ImpersonationLevel.Impersonate
            System.Threading.Thread.Sleep(25)
            objManagementScope.Connect()
            System.Threading.Thread.Sleep(25)
            objManagementClass = New ManagementClass("stdRegProv")
            System.Threading.Thread.Sleep(25)
            objManagementClass.Scope = objManagementScope
            System.Threading.Thread.Sleep(25)
            objManagementBaseObject = objManagementClass.GetMethodParameters("EnumKey")
            System.Threading.Thread.Sleep(25)
            objManagementBaseObject.SetPropertyValue("hDefKey", &H80000002L)
            objManagementBaseObject.SetPropertyValue("sSubKeyName", KeyPath)
            System.Threading.Thread.Sleep(25)
            ' sNames is Nothing when the key has no subkeys or cannot be opened, and then nothing
            ' is added.
            Dim sNames() As String = objManagementClass.InvokeMethod("EnumKey", objManagementBaseObject, Nothing).Properties("sNames").Value
            System.Threading.Thread.Sleep(25)

            If Not IsNothing(sNames) Then
                For Each s As String In sNames
                    System.Threading.Thread.Sleep(5)
                    ' The first failing subkey ends the loop; entries already added stay in Data
                    ' and the remaining subkeys are skipped.
                    Try
                        Data.Items.Add(GetSoftwareItem(Host, KeyPath, s, UniqueID, objManagementClass, objManagementBaseObject))
                    Catch ex As Exception
                        Log("Error in GetSoftwareItems() -> exit loop: " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog, "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log")
                        Exit For
                    End Try
                Next
            End If
            sNames = Nothing
        Catch ex As Exception
            ' The log call is itself guarded so that a logging failure cannot escape this method.
            Try
                Log("Error in GetSoftwareItems(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog, "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log")
            Catch
            End Try
        Finally
            System.Threading.Thread.Sleep(25)
            ' Disposes whichever provider objects were created; objManagementBaseObject here is
            ' the output of the last GetItemData call, or the EnumKey input parameters if no
            ' subkey was read.
            If Not IsNothing(objManagementClass) Then objManagementClass.Dispose() Else objManagementClass = Nothing
            System.Threading.Thread.Sleep(25)
            If Not IsNothing(objManagementBaseObject) Then objManagementBaseObject.Dispose() Else objManagementBaseObject = Nothing
            System.Threading.Thread.Sleep(25)
            objManagementScope = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Returns installed software from the Uninstall key and its Wow6432Node counterpart on Host,
    ''' one entry per subkey, appended in that order. Entries are not de-duplicated, so software
    ''' registered under both keys appears twice. Failures only reach the exception log; the caller
    ''' always receives a non-Nothing container, empty if nothing could be read.
    ''' </summary>
    Public Function GetSoftWares(ByVal Host As String,
                                 ByVal UniqueID As String) As DataContainer

        Dim Data As New DataContainer
        Try
            GetSoftwareItems(Host, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\", Data, UniqueID)
            GetSoftwareItems(Host, "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\", Data, UniqueID)
        Catch ex As Exception
            Try
                Log("Error in GetSoftwares(): " & Host & ", UniqueID=" & UniqueID & ", " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog, "ProfilerWMIConnectorException_" & Host & "_" & UniqueID & ".log")
            Catch
            End Try
        End Try

        Try
            If Not IsNothing(Data) Then
                Return Data
            Else
                Return New DataContainer
            End If
        Catch ex As Exception
            Return New DataContainer
        End Try
    End Function


End Class
