Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Jobs 5, 6, 8, 9, 11, 12 and 13: runs of the built program against the stand-in of the profiler web
''' services. A second argument skips the 120 s start-up wait.
''' </summary>
Public Class ServicesTests
    Implements IClassFixture(Of ServicesRun)

    ''' <summary>
    ''' Shaped like a valid ID but absent from every customers file these tests write, so the
    ''' services deny it.
    ''' </summary>
    Private Const UnknownID As String = "9a0c0305-e82c-4f89-11d3-3f2504e03301"
    ''' <summary>
    ''' Customers-file entry that marks ProgramRun.CustomerID as activated, with no parameters.
    ''' </summary>
    Private Const Activated As String = "<customer id=""" & ProgramRun.CustomerID & """ activated=""true"" />"
    Private ReadOnly Services As ServicesRun

    ''' <summary>
    ''' xUnit builds a new instance for each test while the ServicesRun fixture is shared, so the
    ''' task and msi stores and the uploaded reports are cleared here before every test.
    ''' </summary>
    Public Sub New(ByVal Services As ServicesRun)
        Me.Services = Services
        ProgramRun.ClearStores()
        If Directory.Exists(ServicesRun.ReportsFolder) Then Directory.Delete(ServicesRun.ReportsFolder, True)
    End Sub

    ''' <summary>
    ''' The run's own stored reports; an empty array when the program never made the Reports folder.
    ''' </summary>
    Private Shared Function StoredReports(ByVal Run As ProgramRun) As String()
        Dim Folder As String = Path.Combine(Run.Folder, "Reports")
        Return If(Directory.Exists(Folder), Directory.GetFiles(Folder), {})
    End Function

    <Fact>
    Public Sub DeniedRunsAreCountedTheActivatedRunResetsThemAndTheFifthDenialDeletesTheTask()
        ' Only CustomerID is activated, so every run with UnknownID is denied and counted.
        Services.Write(Activated)
        Dim Run As New ProgramRun
        Run.CreateTask()
        For Denial As Integer = 1 To 4
            Assert.Contains("Access for this Organization ID is denied", Run.Start(UnknownID & " now"))
        Next
        ' The activated run stores one report and sets the count of denials back to zero.
        Run.Start(ProgramRun.CustomerID & " now")
        Assert.Single(StoredReports(Run))
        For Denial As Integer = 1 To 4
            Run.Start(UnknownID & " now")
        Next
        ' Four denials after the reset leave the task in place; had the first four still counted,
        ' the task would be gone by now.
        Assert.True(File.Exists(ProgramRun.TaskFile))
        Run.Start(UnknownID & " now")
        ' The fifth denial in a row deletes the task, and the removal is awaited with a bound.
        Assert.True(ProgramRun.WaitFor(Function() Not File.Exists(ProgramRun.TaskFile)))
    End Sub

    <Fact>
    Public Sub ANewerVersionIsDownloadedCheckedAndInstalledAndTheTaskMovesTenMinutes()
        ' The package is served under the name the version entry gives; its text is what the
        ' install must later find on disk.
        File.WriteAllText(Path.Combine(Services.Folder, "ProfilerClient-1.0.72.msi"), "package 1.0.72")
        Services.Write("<version number=""1.0.72"" package=""ProfilerClient-1.0.72.msi"" updateInfo=""fixes"" />" & Activated)
        Dim Run As New ProgramRun
        Run.CreateTask()
        Run.Start(ProgramRun.CustomerID & " now")
        ' msiexec runs twice, so the test waits until the log holds both lines.
        Assert.True(ProgramRun.WaitFor(Function() File.Exists(ProgramRun.MsiLog) AndAlso File.ReadAllLines(ProgramRun.MsiLog).Length = 2))
        Dim Lines As String() = File.ReadAllLines(ProgramRun.MsiLog)
        ' The old product is removed by its code first, then the download is installed with the
        ' customer ID as its only property.
        Assert.Equal("remove {E5F07292-91FF-41B8-BD67-F9B50CC5E0A9}", Lines(0))
        Dim Install As Match = Regex.Match(Lines(1), "^install (.+\.msi) CUSTOMERID=" & ProgramRun.CustomerID & "$")
        Assert.True(Install.Success, Lines(1))
        ' Group 1 is the path the program saved the download to; its content must equal the served
        ' package.
        Assert.Equal("package 1.0.72", File.ReadAllText(Install.Groups(1).Value))
        ' Moved is taken after the program ended, so the test's clock may be a minute ahead: a run
        ' at 10:59:58 that sets 11:09 is matched by Now+9 taken at 11:00:01.
        Dim Moved As String() = {Now.AddMinutes(9).ToString("HH:mm"), Now.AddMinutes(10).ToString("HH:mm")}
        Assert.True(ProgramRun.WaitFor(Function() Moved.Any(Function(Time) File.ReadAllText(ProgramRun.TaskFile).Contains("st=" & Time))))
        ' A run that installs an update stores no report.
        Assert.Empty(StoredReports(Run))
    End Sub

    <Fact>
    Public Sub APackageWhoseChecksumDoesNotMatchIsNotInstalled()
        File.WriteAllText(Path.Combine(Services.Folder, "ProfilerClient-1.0.72.msi"), "package 1.0.72")
        ' The stated checksum does not match the served package, so the download must be rejected.
        Services.Write("<version number=""1.0.72"" package=""ProfilerClient-1.0.72.msi"" checksum=""" & New String("0"c, 64) & """ />" & Activated)
        Dim Run As New ProgramRun
        Run.Start(ProgramRun.CustomerID & " now")
        ' The rejection is logged, the run still stores its report, and msiexec is never started,
        ' so its log does not exist.
        Assert.Contains("ValidateNewPackage(): ", Run.ReadLog("ProfilerDebugging.log"))
        Assert.Single(StoredReports(Run))
        Assert.False(File.Exists(ProgramRun.MsiLog))
    End Sub

    <Fact>
    Public Sub AnActivatedRunReportsTheSoftwareStoresAndUploadsTheReportAndMovesTheTask()
        ' A fake uninstall entry the Softwares section must pick up; the Finally below removes it
        ' even when an assertion fails.
        Const Uninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ProfilerClientTestApp"
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(Uninstall)
            Key.SetValue("DisplayName", "Test App")
            Key.SetValue("DisplayVersion", "2.1")
        End Using
        Try
            Services.Write("<customer id=""" & ProgramRun.CustomerID & """ activated=""true"">" &
                           "<ProfilerParameter type=""WMI"" class=""Win32_OperatingSystem"" caption=""OperatingSystem"" />" &
                           "<ProfilerClientClass class=""WMI"" lastTimestamp="""" /></customer>")
            Dim Run As New ProgramRun
            Run.CreateTask()
            Run.Start(ProgramRun.CustomerID & " now")

            ' Single fails unless exactly one report was stored.
            Dim Stored As String = File.ReadAllText(StoredReports(Run).Single)
            Dim Report As New XmlDocument
            Report.LoadXml(Stored)
            Dim App As XmlElement = CType(Report.SelectSingleNode("/report/Softwares/item[@DisplayName='Test App']"), XmlElement)
            Assert.Equal("2.1", App.GetAttribute("DisplayVersion"))
            ' Mono's registry keeps key names in lower case.
            Assert.Equal("ProfilerClientTestApp", App.GetAttribute("RegistryKeyName"), ignoreCase:=True)

            Assert.Contains("UploadXML(): true", Run.ReadLog("ProfilerConnectorDebugging.log"))
            ' The copy the services received must be the same text as the stored report.
            Assert.Equal(Stored, File.ReadAllText(Directory.GetFiles(ServicesRun.ReportsFolder).Single))

            ' The new start time is read from the schtasks command line the program logged, then
            ' awaited in the task store.
            Dim NextRun As Match = Regex.Match(Run.ReadLog("ProfilerDebugging.log"), "schtasks.exe /change /tn ProfilerClient /st (\d\d:\d\d)")
            Assert.True(NextRun.Success)
            Assert.True(ProgramRun.WaitFor(Function() File.ReadAllText(ProgramRun.TaskFile).Contains("st=" & NextRun.Groups(1).Value)))
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(Uninstall)
        End Try
    End Sub

    <Fact>
    Public Sub ARunReportsWmiClassesConfigurationChecksPrimaryUserSidAndOu()
        Const CheckedKey As String = "SOFTWARE\ProfilerClientTest"
        Registry.LocalMachine.CreateSubKey(CheckedKey).Close()
        Try
            Dim Run As New ProgramRun
            Dim Checks As String = ""
            ' Six checks, each set up to hold on this run: the created key, the program's own
            ' executable, the volume data, the antivirus state and an update two days old against
            ' a 30-day limit.
            For Each Check As String() In {({"RegistryLocalMachineKeyExists", CheckedKey, ""}), ({"FSFileExists", Path.Combine(Run.Folder, "ProfilerClient.exe"), ""}),
                                             ({"GenericSecBitlockerActive", "", ""}), ({"GenericRealTimeProtection", "", ""}),
                                             ({"GenericAntiVirusInformation", "", ""}), ({"GenericOSWindowsUpdateLastSuccessNewerThan", "", "30"})}
                Checks &= "<ProfilerClientParameter id=""" & Check(0) & """ strId=""" & Check(0) & """ p1=""" & Check(1) & """ dayCount=""" & Check(2) & """ />"
            Next
            Services.Write("<customer id=""" & ProgramRun.CustomerID & """ activated=""true"" perfData=""true"">" &
                           "<ProfilerParameter type=""WMI"" class=""win32_operatingsystem"" caption=""OperatingSystem"" />" & Checks &
                           "<ProfilerClientClass class=""WMI"" /><ProfilerClientClass class=""GetConfigurationReaders"" /></customer>")
            Dim Classes As String = ""
            ' Each of the four classes gets one instance whose Manufacturer names the class and
            ' whose Version is an array of 1 and 2.
            For Each Name As String In {"Win32_BIOS", "Win32_SystemEnclosure", "Win32_ComputerSystemProduct", "Win32_OperatingSystem"}
                Classes &= "<class name=""" & Name & """><property name=""Manufacturer"" /><property name=""Version"" array=""true"" /><instance Manufacturer=""" & Name & " maker""><Version>1</Version><Version>2</Version></instance></class>"
            Next
            ' The BitLocker namespace holds one protected and one unprotected volume;
            ' SecurityCenter2 gives one antivirus product state.
            WindowsHostTests.WriteData(Run.Folder, "WmiRepository.xml", WindowsHostTests.Repository(Classes,
                "<namespace name=""root\cimv2\Security\MicrosoftVolumeEncryption""><class name=""Win32_EncryptableVolume""><property name=""DriveLetter"" /><property name=""ProtectionStatus"" /><instance DriveLetter=""D:"" ProtectionStatus=""0"" /><instance DriveLetter=""C:"" ProtectionStatus=""1"" /></class></namespace>" &
                "<namespace name=""root\SecurityCenter2""><class name=""AntiVirusProduct""><property name=""productState"" /><instance productState=""397568"" /></class></namespace>",
                {"anna", 2, 1}))
            WindowsHostTests.WriteData(Run.Folder, "UpdateHistory.xml", "<history><update date=""" & Now.AddDays(-2).ToString("s") & """ result=""2"" /></history>")
            WindowsHostTests.WriteData(Run.Folder, "LocalAccounts.xml", "<accounts><account sid=""S-1-5-21-11-22-33-500"" /><account sid=""S-1-5-21-44-55-66-501"" /></accounts>")
            ' The computer's DN has an escaped comma in its CN and an entity-escaped & in its OU.
            WindowsHostTests.WriteData(Run.Folder, "ActiveDirectory.xml", "<directory computer=""CN=PC\, 7,OU=R&amp;D,DC=example,DC=test"">" &
                                       "<object dn=""OU=R&amp;D,DC=example,DC=test"" /><object dn=""CN=PC\, 7,OU=R&amp;D,DC=example,DC=test"" /></directory>")

            Run.Start(ProgramRun.CustomerID & " now")
            Dim Report As New XmlDocument
            Report.Load(StoredReports(Run).Single)
            ' The section for Win32_BIOS is named Bios, so its class name is rebuilt in upper
            ' case.
            For Each Name As String In {"Bios", "SystemEnclosure", "ComputerSystemProduct"}
                Assert.Equal("Win32_" & If(Name = "Bios", "BIOS", Name) & " maker", Report.SelectSingleNode("/report/" & Name & "/item/@Manufacturer").Value)
            Next
            ' Array values are joined with a tab: 1 and 2 become "1", tab, "2".
            Assert.Equal("1" & vbTab & "2", Report.SelectSingleNode("/report/OperatingSystem/item/@Version").Value)
            For Each Check As XmlElement In Report.SelectNodes("/report/ConfigurationReaders/item")
                Assert.Equal("True", Check.GetAttribute("Value"))
            Next
            ' The count guards the loop above, which would pass on an empty section.
            Assert.Equal(6, Report.SelectNodes("/report/ConfigurationReaders/item").Count)
            Assert.Equal("NORTHWIND\anna", Report.DocumentElement.GetAttribute("PrimaryUser"))
            ' The SID is the first local account's SID without its last part:
            ' S-1-5-21-11-22-33-500 gives S-1-5-21-11-22-33.
            Assert.Equal("S-1-5-21-11-22-33", Report.DocumentElement.GetAttribute("SID"))
            Assert.Equal("LDAP://OU=R&D,DC=example,DC=test", Report.DocumentElement.GetAttribute("OU"))
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(CheckedKey)
        End Try
    End Sub

    ''' <summary>
    ''' An event in Windows' event XML, written the given number of days ago.
    ''' </summary>
    Private Shared Function LogEvent(ByVal RecordID As Integer, ByVal Provider As String, ByVal ID As Integer, ByVal Level As Integer, ByVal DaysAgo As Integer) As String
        ' Builds one event in the namespace of Windows' event XML, with its creation time in UTC
        ' round-trip form.
        Return "<Event xmlns=""http://schemas.microsoft.com/win/2004/08/events/event""><System><Provider Name=""" & Provider & """ /><EventID>" & ID & "</EventID><Level>" & Level &
               "</Level><TimeCreated SystemTime=""" & Now.AddDays(-DaysAgo).ToUniversalTime.ToString("o") & """ /><EventRecordID>" & RecordID & "</EventRecordID></System></Event>"
    End Function

    <Fact>
    Public Sub ARunReportsOSCrashesAppCrashesBootPerformanceAndEventRulesFromTheEventLog()
        Dim Run As New ProgramRun
        ' Records 1 to 9 are laid out so each section keeps just one: 2 has the wrong level, 4 the
        ' wrong source, 6 and 9 the wrong ID, and 7 is older than the AppCrash timestamp.
        WindowsHostTests.WriteData(Run.Folder, "EventLog.xml", "<logs>" &
            "<log name=""System"">" & LogEvent(1, "BugCheck", 1001, 2, 1) & LogEvent(2, "BugCheck", 1001, 3, 1) & LogEvent(3, "EventLog", 6008, 2, 1) & LogEvent(4, "Kernel", 6008, 2, 1) & "</log>" &
            "<log name=""Application"">" & LogEvent(5, "Application Error", 1000, 2, 1) & LogEvent(6, "Application Error", 1001, 2, 1) & LogEvent(7, "Application Error", 1000, 2, 10) & "</log>" &
            "<log name=""Microsoft-Windows-Diagnostics-Performance/Operational"">" & LogEvent(8, "Diagnostics-Performance", 100, 2, 1) & LogEvent(9, "Diagnostics-Performance", 200, 2, 1) & "</log></logs>")
        Services.Write("<customer id=""" & ProgramRun.CustomerID & """ activated=""true"" perfData=""true"">" &
                       "<ProfilerParameter type=""WMI"" class=""Win32_OperatingSystem"" caption=""OperatingSystem"" />" &
                       "<ProfilerClientClass class=""OSCrash"" /><ProfilerClientClass class=""OSPerformance"" />" &
                       "<ProfilerClientClass class=""AppCrash"" lastTimestamp=""" & Now.AddDays(-5).ToString("yyyy-MM-dd HH:mm:ss") & """ />" &
                       "<ProfilerEventParameter LogName=""System"" EventId=""6008"" EventLevel=""2"" Source=""EventLog"" />" &
                       "<ProfilerEventParameter LogName=""Setup"" EventId=""2"" EventLevel=""4"" Source=""&quot;R&amp;D&quot;"" /></customer>")
        Run.Start(ProgramRun.CustomerID & " now")

        Dim Report As New XmlDocument
        Report.Load(StoredReports(Run).Single)
        Dim Names As New XmlNamespaceManager(Report.NameTable)
        Names.AddNamespace("e", "http://schemas.microsoft.com/win/2004/08/events/event")
        ' Lists the EventRecordID values of a section's events in document order, comma-joined;
        ' Section may carry an XPath predicate to pick one EventLogInformation.
        Dim Records As Func(Of String, String) = Function(Section) String.Join(",", Report.SelectNodes("/report/" & Section & "/e:Event/e:System/e:EventRecordID", Names).Cast(Of XmlNode).Select(Function(ID) ID.InnerText))
        Assert.Equal("1", Records("OSCrashInformation"))
        Assert.Equal("5", Records("AppCrashInformation"))
        Assert.Equal("8", Records("OSPerformanceInformation"))
        ' The System rule for 6008 at level 2 from EventLog matches record 3 but not record 4,
        ' whose source is Kernel.
        Assert.Equal("3", Records("EventLogInformation[@LogName='System']"))
        Dim MissingLog As XmlElement = CType(Report.SelectSingleNode("/report/EventLogInformation[@LogName='Setup']"), XmlElement)
        ' A rule whose log has no events still gives its section, empty, with the source
        ' unescaped.
        Assert.True(MissingLog.IsEmpty)
        Assert.Equal("""R&D""", MissingLog.GetAttribute("EventSource"))
    End Sub

End Class
