' Runs one unattended profiling pass on the local machine and sends the result to a remote service
' as a single XML report. Main first handles the maintenance command-line modes, then asks the
' setup web service whether this customer is activated and whether performance data is wanted; the
' answers land in two module-level flags that the rest of Main reads. When activated, it collects
' WMI hardware and software data, several filtered event-log extracts and configuration-reader
' results, each as an XML fragment. It then wraps them in a checksummed report element, stores the
' report as a file, uploads it and reschedules the next run. When not activated, it counts
' refusals and removes the scheduled tasks after enough of them.
Imports System.ServiceModel
Module Main
    ''' <summary>
    ''' Shared helper for logging, settings, checksums, file storage and task scheduling; every
    ''' routine in the module goes through this single instance.
    ''' </summary>
    Dim Base As New ProfilerBaseClass
    ''' <summary>
    ''' Written only by RefreshProfilerClientSetup from the setup response, so it stays False until
    ''' that call succeeds and must not be read before it.
    ''' </summary>
    Dim ProfilerClientActivated As Boolean = False
    Dim ProfilerPerformanceDataActivated As Boolean = False
    Sub Main()
        Try
            Base.Log("Main(): Starting", ProfilerBaseClass.LogCategories.InformationLog)
            Base.Log("Main(): Starting", ProfilerBaseClass.LogCategories.DebuggingLog)

            ' A single "deletetasks" argument (trimmed, any case) removes the scheduled tasks and
            ' ends the process before the delay, the network check or customer ID validation.
            If My.Application.CommandLineArgs.Count = 1 Then
                If LCase(Trim(My.Application.CommandLineArgs.Item(0))) = "deletetasks" Then
                    Base.DeleteTasks()
                    End
                End If
            End If

            ' Every run without exactly two arguments waits two minutes first; the two-argument
            ' maintenance modes (createtasks, uninstall) start at once.
            If (My.Application.CommandLineArgs.Count <> 2) Then
                Threading.Thread.Sleep(120000)
            End If
            Base.Log("Main(): IsNetworkAvailable()", ProfilerBaseClass.LogCategories.DebuggingLog)
            IsNetworkAvailable()

            Base.Log("Main(): GetCommandLineParams()", ProfilerBaseClass.LogCategories.DebuggingLog)
            Dim CustomerID As String = GetCommandLineParams()


            ' The second argument is only read after GetCommandLineParams has validated the first
            ' one, so createtasks and uninstall still require a valid customer ID in position one.
            If My.Application.CommandLineArgs.Count = 2 Then
                If LCase(Trim(My.Application.CommandLineArgs.Item(1))) = "createtasks" Then
                    Base.CreateTasks(CustomerID)
                    End
                End If
            End If

            If My.Application.CommandLineArgs.Count = 2 Then
                If LCase(Trim(My.Application.CommandLineArgs.Item(1))) = "uninstall" Then
                    Dim oUpdater As New Updater
                    oUpdater.Uninstall()
                    End
                End If
            End If

            ' Must run before the activation check below, because it fills both module flags; if
            ' the query throws, that routine ends the process, so execution only continues past
            ' here with a response in hand.
            Base.Log("Main(): RefreshProfilerClientSetup()", ProfilerBaseClass.LogCategories.DebuggingLog)
            RefreshProfilerClientSetup(CustomerID)

            ' Activation resets the refusal counter that the Else branch increments, so the
            ' five-refusal limit counts only consecutive refusals.
            If ProfilerClientActivated Then
                Base.ZeroNonActivatedCounter()

                ' Self-update happens before any data gathering, so the new files take effect on a
                ' later run rather than this one.
                If Base.IsUpdateAllowed Then
                    Dim oUpdater As New Updater
                    oUpdater.Update(CustomerID)
                End If

                Console.WriteLine("**************************  Copyright Northwind  **************************")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("**  Gathering computer reability and performance statistics in 5 steps   **")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("***************************************************************************")
                Console.WriteLine("")

                ' Alustetaan alustuksia timestamp
                Dim BeginningTime As DateTime = Now

                ' Tietotyypit:
                Dim oParameterHelper As New ParameterHelper
                Dim wmiParameters As New WMIClasses
                Dim configurationReaderParameters As New ConfigurationReaderClasses
                Dim ClientParameters As New ProfilerClientClasses
                Dim eventParameters As New EventClasses


                ' Fills the four parameter collections in place for this customer and installation
                ' ID; they decide which WMI classes, configuration checks, client sections and
                ' event filters run below.
                oParameterHelper.GetAllParameters(CustomerID, Base.GetInstallationIDSetting, wmiParameters, configurationReaderParameters, ClientParameters, eventParameters)

                ' Alustetaan kapuloiden parametrit
                Dim WMIParams As New TaskParameters
                ' Host is the loopback address, so every WMI and software query targets the local
                ' machine; JobName, JobDescription and Host are copied into the report attributes
                ' later.
                With WMIParams
                    .CustomerID = CustomerID
                    .GatherSoftwareInformation = True
                    .Host = "127.0.0.1"
                    .JobDescription = "Profiler Client"
                    .JobName = "Profiler Client"
                    ' A fresh GUID per run is passed to each WMI and software query as the
                    ' UniqueID.
                    .UniqueID = System.Guid.NewGuid.ToString
                    .WMIClasses = wmiParameters
                End With

                ' Alustetaan kapuloiden epäonnistumispaketit
                Dim WMIReturn As New TaskReturnParameters

                ' Alustetaan katselmukset
                Dim wmiOn As Boolean = False
                Dim WMIErrMsg As String = ""

                Dim ReportName As String = ""

                ' Suoritetaan WMI profiilinkeruu näin:
                Dim oXML As New XMLCreator
                ' Each section runs only if its class name appears in the client parameters,
                ' matched after trimming and ignoring case; a skipped section leaves its XML empty
                ' and its report line blank.
                If isProfilerClientClassIncluded("WMI", ClientParameters) Then
                    Console.WriteLine("1/6 Computer hardware configuration and software after 10sec sleep")
                    Threading.Thread.Sleep(10000)

                    Base.Log("Main(): ExecWMIProfile()", ProfilerBaseClass.LogCategories.DebuggingLog)
                    WMIParams.GatherSoftwareInformation = True
                    ExecWMIProfile(WMIParams, wmiOn, WMIReturn, oXML, WMIErrMsg, ReportName)
                End If

                ' Seuraavaksi suoritetaan tapahtumalokien raportointi:
                Dim AppCrashXML As String = ""
                Dim OSCrashXML As String = ""
                Dim OSPerformanceXML As String = ""
                Dim oEventLogXML As String = ""
                Dim ConfigurationXML As String = ""
                ' Every event-log and configuration section depends on the performance-data flag
                ' from the setup response; with it off, the report holds only the WMI part.
                If ProfilerPerformanceDataActivated Then
                    If isProfilerClientClassIncluded("OSCrash", ClientParameters) Then
                        Console.WriteLine("2/6 Computer reliability after 10sec sleep")
                        Threading.Thread.Sleep(10000)
                        Base.Log("Main(): GetOSCrashInformation()", ProfilerBaseClass.LogCategories.DebuggingLog)
                        ' The lower time bound for each section comes from the client parameters;
                        ' when the class is missing, the DateSerial fallback is used, so the time
                        ' filter lets every event through.
                        OSCrashXML = GetOSCrashInformation(getProfilerClientClassLastTimestamp("OSCrash", ClientParameters))
                    End If

                    If isProfilerClientClassIncluded("AppCrash", ClientParameters) Then
                        Console.WriteLine("3/6 Application reliability after 10sec sleep")
                        Threading.Thread.Sleep(10000)
                        Base.Log("Main(): GetAppCrashInformation()", ProfilerBaseClass.LogCategories.DebuggingLog)
                        AppCrashXML = GetAppCrashInformation(getProfilerClientClassLastTimestamp("AppCrash", ClientParameters))
                    End If

                    ' Read before the inclusion test because the event filters below also use this
                    ' OSPerformance timestamp as their lower bound, even when the OSPerformance
                    ' section itself is skipped.
                    Dim OSPerfDatastamp = getProfilerClientClassLastTimestamp("OSPerformance", ClientParameters)
                    If isProfilerClientClassIncluded("OSPerformance", ClientParameters) Then
                        Console.WriteLine("4/6 Operating System performance after 10sec sleep")
                        Threading.Thread.Sleep(10000)
                        Base.Log("Main(): GetOSPerformanceInformation()", ProfilerBaseClass.LogCategories.DebuggingLog)
                        OSPerformanceXML = GetOSPerformanceInformation(OSPerfDatastamp)
                    End If

                    ' Each configured event filter adds its own EventLogInformation element; the
                    ' fragments are appended in filter order with nothing between them.
                    If eventParameters.Items.Count > 0 Then
                        Console.WriteLine("5/6 Events after 10sec sleep")
                        Threading.Thread.Sleep(10000)
                        Base.Log("Main(): GetEventLogInformation()", ProfilerBaseClass.LogCategories.DebuggingLog)
                        For Each Param As EventClass In eventParameters.Items
                            oEventLogXML = oEventLogXML & GetEventLogInformation(Param, OSPerfDatastamp)
                        Next
                    End If
                    If isProfilerClientClassIncluded("GetConfigurationReaders", ClientParameters) Then
                        Console.WriteLine("6/6 Report configuration readers after 10sec sleep")
                        Threading.Thread.Sleep(10000)

                        Base.Log("Main(): GetConfigurationReaderDataXML()", ProfilerBaseClass.LogCategories.DebuggingLog)
                        ConfigurationXML = GetConfigurationReaderDataXML(configurationReaderParameters)
                    End If
                End If

                ' Lopetetaan alustuksen timestamp
                Dim EndingTime As DateTime = Now


                ' Alustetaan XML:n luonti..
                Base.Log("Main(): Constructing XML..", ProfilerBaseClass.LogCategories.DebuggingLog)
                ' Sections are joined in a fixed order, each followed by a newline; empty sections
                ' therefore show up as blank lines inside the report.
                Dim ClientXML As String = oXML.XML & vbNewLine & _
                                          OSCrashXML & vbNewLine & _
                                          AppCrashXML & vbNewLine & _
                                          oEventLogXML & vbNewLine & _
                                          OSPerformanceXML & vbNewLine & _
                                          ConfigurationXML & vbNewLine


                ' Syötetään profiilitiedoista ClientXML-elementtien ympärille report-elementin sisään
                Dim oADutils As New ADUtils
                ' Both values are escaped before going into attributes; an empty primary user
                ' becomes "N/A", while an empty OU stays as an empty attribute.
                Dim PrimaryUser As String = System.Security.SecurityElement.Escape(oADutils.GetPrimaryUser)
                If PrimaryUser = "" Then
                    PrimaryUser = "N/A"
                End If

                Dim OU As String = System.Security.SecurityElement.Escape(oADutils.GetOUInformation)

                ' If the SID lookup fails, the SID attribute is built from whatever the function
                ' returned.
                Dim ComputerSID As String = GetComputerSID()
                ' First checksum needed, so let's do it temporary report and then count checksum
                Dim TempFinalXML As String = "<report Type=""Client"" JobName=""" & WMIParams.JobName & """ JobDescription=""" & WMIParams.JobDescription & """ ProductID=""30"" CustomerID=""" & CustomerID & """ Host=""" & WMIParams.Host & """ StartTime=""" & BeginningTime & """ EndTime=""" & EndingTime & """ Version=""" & ProfilerBaseClass.Version & """ TrulyCompleted=""" & WMIReturn.TrulyCompleted & """ InstallationID=""" & Base.GetInstallationIDSetting & """ PrimaryUser=""" & PrimaryUser & """ SID=""" & ComputerSID & """ OU=""" & OU & """>" & ClientXML & "</report>"
                ' Count checksum
                Dim CheckSum As String
                ' The checksum is computed over the report without the CheckSum attribute; the
                ' final string below must match this temporary one exactly apart from that
                ' inserted attribute, or the checksum no longer describes the sent content.
                CheckSum = Base.GetChecksum(TempFinalXML)

                ' Create whole report again, but this time insert checksum
                Dim FinalXML As String = "<report Type=""Client"" JobName=""" & WMIParams.JobName & """ JobDescription=""" & WMIParams.JobDescription & """ ProductID=""30"" CustomerID=""" & CustomerID & """ Host=""" & WMIParams.Host & """ StartTime=""" & BeginningTime & """ EndTime=""" & EndingTime & """ Version=""" & ProfilerBaseClass.Version & """ TrulyCompleted=""" & WMIReturn.TrulyCompleted & """ InstallationID=""" & Base.GetInstallationIDSetting & """ PrimaryUser=""" & PrimaryUser & """ SID=""" & ComputerSID & """ OU=""" & OU & """ CheckSum=""" & CheckSum & """>" & ClientXML & "</report>"
                ' The file name that follows is year, month, day, a hyphen, then hour, minute,
                ' second and milliseconds, all taken from EndingTime; milliseconds use format
                ' "00", so 7 ms gives "07" and 345 ms gives "345".
                Base.Log("Main(): Constructing XML done.", ProfilerBaseClass.LogCategories.DebuggingLog)

                ' Muodostetaan tallennettavan tiedoston nimi
                Dim thisFileName As String = DateAndTime.Year(EndingTime) & Format(DateAndTime.Month(EndingTime), "00") & Format(DateAndTime.Day(EndingTime), "00") & "-" & Format(DateAndTime.Hour(EndingTime), "00") & Format(DateAndTime.Minute(EndingTime), "00") & Format(DateAndTime.Second(EndingTime), "00") & Format(EndingTime.Millisecond, "00")

                ' Store the file
                Base.StoreXML(thisFileName & ".xml", FinalXML)

                ' Luodaan Connector 
                Dim oConnector As New Connector

                ' Lähetetään tiedosto tietokantaan
                Base.Log("Main(): Uploading XML..", ProfilerBaseClass.LogCategories.DebuggingLog)
                ' The report is stored locally before upload, so a copy exists even if the upload
                ' throws and jumps to the catch below.
                oConnector.UploadXML(FinalXML)
                Base.Log("Main(): Construct XML done.", ProfilerBaseClass.LogCategories.DebuggingLog)

                ' Ajastetaan Seuraava jobi randomilla
                Console.WriteLine("Randomize next runtime")
                Base.Log("Main(): RandomNextRunTime()", ProfilerBaseClass.LogCategories.DebuggingLog)
                ' Runs only after a completed upload call; any exception before this point skips
                ' the rescheduling for this run.
                RandomNextRunTime()

                Console.WriteLine("")
                Console.WriteLine("**************************  Copyright Northwind  **************************")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("**                        All done! Have nice day                        **")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("***************************************************************************")
            Else ' Profiler is not autorized to run in this organization
                Console.WriteLine("")
                Console.WriteLine("**************************  Copyright Northwind  **************************")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("**             Access for this Organization ID is denied                 **")
                Console.WriteLine("**                                                                       **")
                Console.WriteLine("***************************************************************************")

                ' Each refused run raises the stored counter; on the fifth consecutive refusal, or
                ' any one after it, the scheduled tasks are deleted so the client stops running.
                Base.IncNonActivatedCounter()
                If Base.GetNonActivatedCounter >= 5 Then
                    Base.DeleteTasks()
                End If
            End If

            Base.Log("Main(): End", ProfilerBaseClass.LogCategories.InformationLog)
            Base.Log("Main(): End", ProfilerBaseClass.LogCategories.DebuggingLog)
        Catch ex As Exception
            ' Any unhandled failure in the pass is logged and the process exits normally, so a
            ' failed upload or gathering step leaves no exit code behind.
            Base.Log("Error in Main(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
        End Try

    End Sub

    ''' <summary>
    ''' Case-insensitive, trimmed name match against the client parameter list; any exception while
    ''' walking it counts as "not included".
    ''' </summary>
    Private Function isProfilerClientClassIncluded(ByVal ClassName As String, ByVal Classes As ProfilerClientClasses) As Boolean
        Try
            For Each Client As ProfilerClientClass In Classes.Items
                If LCase(Trim(Client.ClassName)) = LCase(Trim(ClassName)) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same trimmed, case-insensitive match as isProfilerClientClassIncluded and returns
    ''' the first matching entry's timestamp; when nothing matches or enumeration throws, it returns
    ''' the DateSerial fallback.
    ''' </summary>
    Private Function getProfilerClientClassLastTimestamp(ByVal ClassName As String, ByVal Classes As ProfilerClientClasses) As DateTime
        Try
            For Each Client As ProfilerClientClass In Classes.Items
                If LCase(Trim(Client.ClassName)) = LCase(Trim(ClassName)) Then
                    Return Client.lastTimestamp
                End If
            Next
            Return DateAndTime.DateSerial(1900, 1, 1)
        Catch ex As Exception
            Return DateAndTime.DateSerial(1900, 1, 1)
        End Try
    End Function

    ''' <summary>
    ''' Appends one XML element per WMI query to the shared XMLCreator and reports overall success
    ''' through retVal; errMsg and the device flag are passed ByRef into every query, so they build
    ''' up across all queries of this call.
    ''' </summary>
    Private Sub ExecWMIProfile(ByRef Params As TaskParameters, ByRef SetTrueIfWMIDevice As Boolean, ByRef retVal As TaskReturnParameters, ByRef oXML As XMLCreator, ByRef errMsg As String, ByRef fileName As String)
        Dim MyHost As String
        ' Reset first so the flags reflect only the queries made in this call.
        SetTrueIfWMIDevice = False
        ' Starts optimistic; any element that cannot be added turns it False, and it never goes
        ' back to True within this call.
        retVal.TrulyCompleted = True

        Dim WMIConn As New WMIConnector
        MyHost = Params.Host

        ' Bios
        Dim WMIContainer As DataContainer
        ' Three fixed classes are always queried first, so Bios, SystemEnclosure and
        ' ComputerSystemProduct lead the WMI section regardless of configuration.
        WMIContainer = WMIConn.ExecProfilerQuery(MyHost, "WIN32_Bios", Params.UniqueID, errMsg, SetTrueIfWMIDevice)
        If Not oXML.AddElement("Bios", WMIContainer.Items) Then retVal.TrulyCompleted = False

        ' SystemEnclosure
        WMIContainer = WMIConn.ExecProfilerQuery(MyHost, "Win32_SystemEnclosure", Params.UniqueID, errMsg, SetTrueIfWMIDevice)
        If Not oXML.AddElement("SystemEnclosure", WMIContainer.Items) Then retVal.TrulyCompleted = False

        ' ComputerSystemProduct
        WMIContainer = WMIConn.ExecProfilerQuery(MyHost, "Win32_ComputerSystemProduct", Params.UniqueID, errMsg, SetTrueIfWMIDevice)
        If Not oXML.AddElement("ComputerSystemProduct", WMIContainer.Items) Then retVal.TrulyCompleted = False

        Dim WMIClass As WMIClass
        ' Configured classes follow in list order, queried by ClassName but written under their
        ' Caption.
        For Each WMIClass In Params.WMIClasses.Items
            WMIContainer = WMIConn.ExecProfilerQuery(MyHost, WMIClass.ClassName, Params.UniqueID, errMsg, SetTrueIfWMIDevice)
            Base.Log("ExecWMIProfile(): " & WMIClass.ClassName, ProfilerBaseClass.LogCategories.DebuggingLog)
            If Not oXML.AddElement(WMIClass.Caption, WMIContainer.Items) Then retVal.TrulyCompleted = False
        Next

        ' Main sets this to True before calling, so the software inventory is always gathered in
        ' the current flow.
        If Params.GatherSoftwareInformation = True Then
            Base.Log("Let's gather software information...", ProfilerBaseClass.LogCategories.DebuggingLog)
            Dim SoftConn As New SoftwareConnector
            Dim oContainer As DataContainer
            oContainer = SoftConn.GetSoftWares(MyHost, Params.UniqueID)
            Base.Log("Number of softwares: " & oContainer.Items.Count, ProfilerBaseClass.LogCategories.DebuggingLog)
            If Not oXML.AddElement("Softwares", oContainer.Items) Then
                retVal.TrulyCompleted = False
                Base.Log("Software element could not be created without an error.", ProfilerBaseClass.LogCategories.DebuggingLog)
            End If
            Base.Log("retVal.TrulyCompleted = " & retVal.TrulyCompleted, ProfilerBaseClass.LogCategories.DebuggingLog)
            Base.Log("Gathering software information, done.", ProfilerBaseClass.LogCategories.DebuggingLog)
        End If

        ' The final value is True only when every element was added and errMsg is empty or
        ' whitespace after all queries.
        retVal.TrulyCompleted = retVal.TrulyCompleted And (Len(Trim(errMsg)) = 0)
        ' The accumulated error text is kept only on failure; on success retVal.ErrMsg is left
        ' unchanged.
        If retVal.TrulyCompleted = False Then retVal.ErrMsg = errMsg

    End Sub

    ''' <summary>
    ''' Reads the whole diagnostics-performance log with a match-all query and keeps events with ID
    ''' 100 created at or after lastDatestamp, wrapping each event's own XML in one
    ''' OSPerformanceInformation element.
    ''' </summary>
    Private Function GetOSPerformanceInformation(ByVal lastDatestamp As DateTime) As String
        Try
            Dim OSPerformanceXML As String = "<OSPerformanceInformation>"
            Dim LogName As String = "Microsoft-Windows-Diagnostics-Performance/Operational"
            Dim query As String = "*"
            Dim evtquery As New System.Diagnostics.Eventing.Reader.EventLogQuery(LogName, System.Diagnostics.Eventing.Reader.PathType.LogName, query)
            Dim evtreader As System.Diagnostics.Eventing.Reader.EventLogReader
            Try
                evtreader = New System.Diagnostics.Eventing.Reader.EventLogReader(evtquery)
            Catch ex As System.Diagnostics.Eventing.Reader.EventLogNotFoundException
                ' A missing log gives an empty self-closing element instead of an error, so the
                ' report still contains the section tag.
                Return ("<OSPerformanceInformation />")
            End Try
            Dim evt As System.Diagnostics.Eventing.Reader.EventRecord = evtreader.ReadEvent
            While Not (evt Is Nothing)
                ' The filter runs client-side on every record, so the time spent grows with the
                ' size of the whole log, not with the number of matches.
                If evt.TimeCreated >= lastDatestamp Then

                    If evt.Id = 100 Then
                        OSPerformanceXML &= evt.ToXml() & vbCrLf

                    End If
                End If
                evt = evtreader.ReadEvent()
            End While
            ' The reader is disposed only on the normal path; the catch below returns the empty
            ' element instead.
            evtreader.Dispose()
            Return OSPerformanceXML & "</OSPerformanceInformation>"


        Catch ex As Exception
            Base.Log("Error in GetOSPerformanceInformation(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            Return ("<OSPerformanceInformation />")
        End Try
    End Function

    ''' <summary>
    ''' Scans the whole Application log and keeps events that are at Error level with ID 1000 and
    ''' created at or after lastDatestamp; each matching event's XML goes on its own line inside
    ''' AppCrashInformation.
    ''' </summary>
    Private Function GetAppCrashInformation(ByVal lastDatestamp As DateTime) As String
        Try
            ' Alustetaan xml:n juuritieto
            Dim AppCrashXML As String = "<AppCrashInformation>"

            ' Määritetään kyselyparametrit (Application crash LogName=Application, kysely *)
            Dim LogName As String = "Application"
            Dim query As String = "*"

            ' Alustetaan kysely
            Dim evtquery As New System.Diagnostics.Eventing.Reader.EventLogQuery(LogName, System.Diagnostics.Eventing.Reader.PathType.LogName, query)
            Dim evtreader As System.Diagnostics.Eventing.Reader.EventLogReader
            Try
                evtreader = New System.Diagnostics.Eventing.Reader.EventLogReader(evtquery)
            Catch ex As System.Diagnostics.Eventing.Reader.EventLogNotFoundException

            End Try

            Dim evt As System.Diagnostics.Eventing.Reader.EventRecord = evtreader.ReadEvent
            While Not (evt Is Nothing)
                If evt.TimeCreated >= lastDatestamp Then

                    ' Both conditions must hold; an event with ID 1000 at any other level is
                    ' skipped.
                    If evt.Level = System.Diagnostics.Eventing.Reader.StandardEventLevel.Error And _
                        evt.Id = 1000 Then

                        AppCrashXML = AppCrashXML & evt.ToXml() & vbCrLf

                    End If
                End If
                evt = evtreader.ReadEvent()

            End While
            evtreader.Dispose()

            Return AppCrashXML + "</AppCrashInformation>"

        Catch ex As Exception
            Base.Log("Error in GetAppCrashInformation(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            Return ("<AppCrashInformation />")
        End Try

    End Function

    ''' <summary>
    ''' Same scan as GetAppCrashInformation but over the System log, keeping Error-level events with
    ''' ID 1001; a failure anywhere is logged and gives an empty OSCrashInformation element.
    ''' </summary>
    Private Function GetOSCrashInformation(ByVal lastDatestamp As DateTime) As String
        Try
            ' Alustetaan xml:n juuritieto
            Dim OSCrashXML As String = "<OSCrashInformation>"

            ' Määritetään kyselyparametrit (OS crash LogName=System, kysely *)
            Dim LogName As String = "System"
            Dim query As String = "*"

            ' Alustetaan kysely
            Dim evtquery As New System.Diagnostics.Eventing.Reader.EventLogQuery(LogName, System.Diagnostics.Eventing.Reader.PathType.LogName, query)
            Dim evtreader As System.Diagnostics.Eventing.Reader.EventLogReader
            Try
                evtreader = New System.Diagnostics.Eventing.Reader.EventLogReader(evtquery)
            Catch ex As System.Diagnostics.Eventing.Reader.EventLogNotFoundException

            End Try

            Dim oEvent As System.Diagnostics.Eventing.Reader.EventRecord = evtreader.ReadEvent
            While Not (oEvent Is Nothing)
                If oEvent.TimeCreated >= lastDatestamp Then
                    If oEvent.Level = System.Diagnostics.Eventing.Reader.StandardEventLevel.Error And _
                        oEvent.Id = 1001 Then

                        OSCrashXML = OSCrashXML & oEvent.ToXml() & vbCrLf


                    End If
                End If
                oEvent = evtreader.ReadEvent()

            End While
            evtreader.Dispose()

            Return OSCrashXML + "</OSCrashInformation>"

        Catch ex As Exception
            Base.Log("Error in GetOSCrashInformation(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            Return ("<OSCrashInformation />")
        End Try

    End Function

    ''' <summary>
    ''' Builds one EventLogInformation element for one configured filter, whose escaped LogName,
    ''' EventID, EventLevel and Source become its attributes, and fills it with the matching events
    ''' from that log.
    ''' </summary>
    Private Function GetEventLogInformation(ByVal EventParameter As EventClass, ByVal lastDatestamp As DateTime) As String
        Dim EventParameterInfo As String = "LogName=""" & System.Security.SecurityElement.Escape(EventParameter.LogName) & """" & _
                                            " EventID=""" & System.Security.SecurityElement.Escape(EventParameter.EventID) & """" & _
                                            " EventLevel=""" & System.Security.SecurityElement.Escape(EventParameter.EventLevel) & """" & _
                                            " EventSource=""" & System.Security.SecurityElement.Escape(EventParameter.Source) & """"

        Try
            ' Alustetaan xml:n juuritieto
            Dim SearchResult_XML As String = "<EventLogInformation " + EventParameterInfo + ">"

            ' Määritetään kyselyparametrit
            Dim LogName As String = EventParameter.LogName
            Dim query As String = "*"

            ' Alustetaan kysely
            Dim evtquery As New System.Diagnostics.Eventing.Reader.EventLogQuery(LogName, System.Diagnostics.Eventing.Reader.PathType.LogName, query)
            Dim evtreader As System.Diagnostics.Eventing.Reader.EventLogReader
            Try
                evtreader = New System.Diagnostics.Eventing.Reader.EventLogReader(evtquery)
            Catch ex As System.Diagnostics.Eventing.Reader.EventLogNotFoundException

            End Try

            Dim Event_ As System.Diagnostics.Eventing.Reader.EventRecord = evtreader.ReadEvent
            While Not (Event_ Is Nothing)
                If Event_.TimeCreated >= lastDatestamp Then
                    ' An empty Source means any provider; otherwise the provider name must match
                    ' exactly, case included. For example, EventID "7036", EventLevel "4" and
                    ' Source "" keep every level-4 event with ID 7036 in the log, whatever wrote
                    ' it.
                    If EventParameter.Source <> "" Then
                        ' EventLevel and EventID are converted with CDbl; a non-numeric value
                        ' throws, and the catch returns the attribute-only element with no events.
                        If (Event_.Level = CDbl(EventParameter.EventLevel)) _
                            And (Event_.Id = CDbl(EventParameter.EventID)) _
                            And (Event_.ProviderName = EventParameter.Source) Then

                            SearchResult_XML = SearchResult_XML & Event_.ToXml() & vbCrLf
                        End If
                    Else
                        If (Event_.Level = CDbl(EventParameter.EventLevel)) _
                            And (Event_.Id = CDbl(EventParameter.EventID)) Then

                            SearchResult_XML = SearchResult_XML & Event_.ToXml() & vbCrLf
                        End If
                    End If

                End If
                Event_ = evtreader.ReadEvent()

            End While
            evtreader.Dispose()

            Return SearchResult_XML + "</EventLogInformation>"

        Catch ex As Exception
            Base.Log("Error in GetEventLogInformation(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            ' The error form keeps the filter attributes, so the receiver can still tell which
            ' filter produced no data.
            Return "<EventLogInformation " + EventParameterInfo + " />"
        End Try

    End Function

    ''' <summary>
    ''' Gives the network one 30-second chance to appear; if it is still unavailable, the process
    ''' ends without logging.
    ''' </summary>
    Private Sub IsNetworkAvailable()
        If My.Computer.Network.IsAvailable = False Then
            Console.WriteLine("No network connection. Waiting 30 seconds to get connection")
            Threading.Thread.Sleep(30000)
            If My.Computer.Network.IsAvailable = False Then
                Console.WriteLine("Still no network connection found. Ending application. Bye!")
                End
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first argument as the customer ID; with no arguments it prints a notice and
    ''' ends, and an ID that fails validation ends the process silently.
    ''' </summary>
    Private Function GetCommandLineParams() As String
        If My.Application.CommandLineArgs.Count = 0 Then
            Console.Write("This application has been developed by Northwind Oy http://www.northwind.example and should not use by others than approved personnel in any purposes")
            Console.Write("Application needs an organization id value delivered by Northwind")
            End
        Else
            Dim CustomerID = My.Application.CommandLineArgs.First
            If Base.IsValidCustomerID(CustomerID) Then
                Return CustomerID
            Else
                End
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the local machine through the WinNT directory provider, takes its first child account
    ''' and reads that account's objectSID bytes.
    ''' </summary>
    Private Function GetComputerSID() As String
        Try
            Dim directoryEntry As New System.DirectoryServices.DirectoryEntry(String.Format("WinNT://{0},Computer", System.Environment.MachineName))
            Dim userSid As New System.Security.Principal.SecurityIdentifier(DirectCast(directoryEntry.Children().Cast(Of System.DirectoryServices.DirectoryEntry)().First().InvokeGet("objectSID"), Byte()), 0)
            ' AccountDomainSid drops the last relative ID, so an account SID of the form
            ' S-1-5-21-a-b-c-1001 yields S-1-5-21-a-b-c, the machine part shared by all local
            ' accounts.
            Dim domainSid As System.Security.Principal.SecurityIdentifier = userSid.AccountDomainSid
            Return domainSid.AccountDomainSid.ToString
        Catch ex As Exception
            Base.Log("Error in GetComputerSID(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)

        End Try
    End Function

    ''' <summary>
    ''' Turns each configuration check into a row of caption and value pairs, runs the check it
    ''' names, and returns all rows as one ConfigurationReaders element; any exception discards
    ''' every row and returns the empty element.
    ''' </summary>
    Private Function GetConfigurationReaderDataXML(ByVal Parameters As ConfigurationReaderClasses) As String
        Try
            ' Pyörimisen aikana saatavien tulosten suoritus, 
            ' Jokaiselle yksittäiselle riville suoritettaviksi tulleille testiarvoille suoritetaan
            ' synkronisin metodein omat kutsut.

            Dim MyResults As New DataContainer
            Dim Reader As New SelvarioConfigReader
            Dim item As PropertyPair
            Dim item_StrID As PropertyPair
            ' Row layout is ID, StrID, P1, P2, P3, an optional DayCount, and then Value last; the
            ' receiver sees the parameters next to the result they produced.
            For Each Parameter As ConfigurationReaderClass In Parameters.Items
                ' Alustetaan rivikohtainen Container
                Dim MyRowData As New PropertyPairs

                item = New PropertyPair
                item.Caption = "ID"
                item.Value = Parameter.ID
                MyRowData.Items.Add(item)

                item_StrID = New PropertyPair
                item_StrID.Caption = "StrID"
                item_StrID.Value = Parameter.StrID
                MyRowData.Items.Add(item_StrID)

                ' Lisätään parametrin eka kenttä
                Dim item_p1 As New PropertyPair
                item_p1.Caption = "P1"
                item_p1.Value = Parameter.p1
                MyRowData.Items.Add(item_p1)

                ' Lisätään parametrin toinen kenttä
                Dim item_p2 As New PropertyPair
                item_p2.Caption = "P2"
                item_p2.Value = Parameter.p2
                MyRowData.Items.Add(item_p2)

                ' Lisätään parametrin kolmas kenttä
                Dim item_p3 As New PropertyPair
                item_p3.Caption = "P3"
                item_p3.Value = Parameter.p3
                MyRowData.Items.Add(item_p3)

                ' -1 marks "no day count"; only then is DayCount left out of the row.
                If Parameter.dayCount <> -1 Then
                    ' Lisätään dayCount
                    Dim dayCount_item As New PropertyPair
                    dayCount_item.Caption = "DayCount"
                    dayCount_item.Value = Parameter.dayCount
                    MyRowData.Items.Add(dayCount_item)
                End If


                ' Suoritetaan haku:
                Dim Value_item As New PropertyPair
                Value_item.Caption = "Value"
                ' StrID picks which reader method runs and which of p1 to p3 and dayCount it uses;
                ' the parameters not listed for a case are ignored.
                Select Case Parameter.StrID

                    Case "RegistryCurrentUserKeyExists"
                        Value_item.Value = Reader.RegistryCurrentUserKeyExists(Parameter.p1)
                    Case "RegistryLocalMachineKeyExists"
                        Value_item.Value = Reader.RegistryLocalMachineKeyExists(Parameter.p1)
                    Case "RegistryValueExists"
                        Value_item.Value = Reader.RegistryValueExists(Parameter.p1, Parameter.p2)
                    Case "RegistryValueIsExpected"
                        Value_item.Value = Reader.RegistryValueIsExpected(Parameter.p1, Parameter.p2, Parameter.p3)
                    Case "FSFileExists"
                        Value_item.Value = Reader.FSFileExists(Parameter.p1)
                    Case "FSDirectoryExists"
                        Value_item.Value = Reader.FSDirectoryExists(Parameter.p1)
                    Case "FSFileIsNotOlderThanDays"
                        ' we need dayCount for that
                        Value_item.Value = Reader.FSFileIsNotOlderThanDays(Parameter.p1, Parameter.dayCount)
                    Case "GenericSecBitlockerActive"
                        Value_item.Value = Reader.GenericSecBitlockerActive
                    Case "GenericRealTimeProtection"
                        Value_item.Value = Reader.GenericRealTimeProtection
                    Case "GenericOSWindowsUpdateLastSuccessNewerThan"
                        Value_item.Value = Reader.GenericOSWindowsUpdateLastSuccessNewerThan(Parameter.dayCount)
                    Case "GenericAntiVirusInformation"
                        Value_item.Value = Reader.GenericAntiVirusInformation
                    ' An unrecognised StrID still produces a full row, with an empty Value,
                    ' instead of being dropped.
                    Case Else
                        Value_item.Value = ""

                End Select

                ' Lisätään value arvojen listaan
                MyRowData.Items.Add(Value_item)

                ' Lisätään datacontaineriin datariville suoritetun haun tulos
                MyResults.Items.Add(MyRowData)
            Next
            ' The timestamp is written only after every row has been built, so it marks a loop
            ' that ran to the end; its own failure does not stop the XML below.
            WriteConfigReaderLastTime()

            Dim XML As New XMLCreator
            ' The return value of AddElement is not checked here, unlike in ExecWMIProfile.
            XML.AddElement("ConfigurationReaders", MyResults.Items)

            Return XML.XML
        Catch ex As Exception
            Base.Log("Error in GetConfigurationReaderDataXML(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            Return "<ConfigurationReaders />"
        End Try

    End Function

    Private Sub WriteConfigReaderLastTime()
        Try
            ' Writes the current local time, in default string form, under a machine-wide registry
            ' key; a failure goes to the application log, not the profiler log.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\drataTro\ConfigChecker", "LastSuccessTime", Now.ToString)
        Catch ex As Exception
            My.Application.Log.WriteEntry(Now + " : ERROR : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the next-run scheduling so that a scheduling error is logged and does not reach the
    ''' catch in Main.
    ''' </summary>
    Private Sub RandomNextRunTime()
        Try
            Base.UpdateNextTask()
        Catch ex As Exception
            Base.Log("Error in RandomNextRunTime(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the setup web service, with the customer and installation IDs, whether this client may
    ''' run and whether performance data is wanted, and stores both answers in the module flags.
    ''' </summary>
    Private Function RefreshProfilerClientSetup(ByVal CustomerID As String) As Boolean
        Try
            ' Transport security with Basic credentials: the endpoint must be HTTPS, and the user
            ' name and password from the settings are sent with the request.
            Dim bind As New System.ServiceModel.BasicHttpBinding(BasicHttpSecurityMode.Transport)
            bind.Name = "BasicHttpBinding_Profiler"
            bind.Security.Transport.ClientCredentialType = HttpClientCredentialType.Basic
            Dim endpointAddress As New System.ServiceModel.EndpointAddress(Base.EndpointPrefix & "/profilerclient/v107/profilersetupquery")
            Dim port As New ProfilerClientSetupQuery.profilerClientSetupQueryPortTypeClient(bind, endpointAddress)

            ' ProfilerClientSetupQuery
            Dim ProfilerClientSetupQuery_request As New ProfilerClientSetupQuery.ProfilerClientSetupQueryRequestType
            Dim ProfilerClientSetupQuery_response As New ProfilerClientSetupQuery.ProfilerClientSetupQueryResponseType
            ProfilerClientSetupQuery_request.CustomerID = CustomerID
            ' Runs before the installation ID is read, so the request carries the value left after
            ' CheckInstallationID.
            Base.CheckInstallationID()
            ProfilerClientSetupQuery_request.InstallationID = Base.GetInstallationIDSetting
            port.ClientCredentials.UserName.UserName = Base.GetUsernameForAuth
            port.ClientCredentials.UserName.Password = Base.GetPasswordForAuth
            Base.LogRequest(ProfilerClientSetupQuery_request, "ProfilerClient.Main.RefreshProfilerClientSetup", endpointAddress)
            ProfilerClientSetupQuery_response = port.profilerClientSetupQuery(ProfilerClientSetupQuery_request)
            ' A response without ProfilerClientSetup or ActivationSetup throws here, which lands
            ' in the catch and ends the process.
            ProfilerClientActivated = ProfilerClientSetupQuery_response.ProfilerClientSetup.ActivationSetup.ProfilerClientActivated
            ProfilerPerformanceDataActivated = ProfilerClientSetupQuery_response.ProfilerClientSetup.ActivationSetup.PerfDataActivated
            Return True
        Catch ex As Exception
            ' Any failure, including network, authentication or a malformed response, is logged
            ' and ends the process, so Main never sees a False return.
            Base.Log("Error in RefreshProfilerSetup(): " & ex.Message, ProfilerBaseClass.LogCategories.ExceptionLog)
            End
        End Try
    End Function

End Module
