Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The rules that the report's primary user and configuration checks rest on, through the
''' program's own classes over the stand-ins' data beside the test assembly.
''' </summary>
Public Class WindowsHostTests

    ''' <summary>
    ''' Registry path under HKLM whose LastLoggedOnUser value is the fallback for the primary user.
    ''' The test creates it and deletes it again.
    ''' </summary>
    Private Const LogonUI As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI"

    ''' <summary>
    ''' Overwrites any earlier file of that name, so each step of a test sees only the data it just
    ''' wrote.
    ''' </summary>
    Friend Shared Sub WriteData(ByVal Folder As String, ByVal Name As String, ByVal Content As String)
        File.WriteAllText(Path.Combine(Folder, Name), Content)
    End Sub

    ''' <summary>
    ''' A repository with the given classes of root\cimv2 beside the logon events (user, logon type,
    ''' days ago), and the given other namespaces.
    ''' </summary>
    Friend Shared Function Repository(ByVal Classes As String, ByVal Namespaces As String, ParamArray Logons As Object()()) As String
        Dim Events As String = ""
        For Each Logon As Object() In Logons
            ' Each logon becomes a Security event 4624. Its insertion strings follow that event's
            ' field order, which puts the user in the sixth string, the domain in the seventh and
            ' the logon type in the ninth. TimeWritten is Now minus the given days, in DMTF form.
            Events &= "<instance Logfile=""Security"" EventCode=""4624"" TimeWritten=""" & ManagementDateTimeConverter.ToDmtfDateTime(Now.AddDays(-CInt(Logon(2)))) & """>" &
                      String.Concat({"S-1-5-18", "PC$", "NORTHWIND", "0x3e7", "S-1-5-21-1-2-3-1001", CStr(Logon(0)), "NORTHWIND", "0x1"}.Select(Function(Text) "<InsertionStrings>" & Text & "</InsertionStrings>")) &
                      "<InsertionStrings>" & CStr(Logon(1)) & "</InsertionStrings></instance>"
        Next
        ' The cimv2 namespace holds the extra classes and the logon-event class, and the other
        ' namespaces follow it as siblings.
        Return "<repository><namespace name=""root\cimv2"">" & Classes &
               "<class name=""Win32_NTLogEvent""><property name=""EventCode"" /><property name=""InsertionStrings"" array=""true"" /><property name=""Logfile"" /><property name=""TimeWritten"" />" & Events & "</class>" &
               "</namespace>" & Namespaces & "</repository>"
    End Function

    ''' <summary>
    ''' Makes one AntiVirusProduct instance per state, in the given order. The order matters because
    ''' the information check reads only the first.
    ''' </summary>
    Private Shared Function AntiVirus(ParamArray States As Integer()) As String
        Return "<namespace name=""root\SecurityCenter2""><class name=""AntiVirusProduct""><property name=""productState"" />" &
               String.Concat(States.Select(Function(State) "<instance productState=""" & State & """ />")) & "</class></namespace>"
    End Function

    <Fact>
    Public Sub PrimaryUserHasMostInteractiveOrUnlockLogonsInFifteenDaysElseTheLastLoggedOnUser()
        Dim Here As String = AppDomain.CurrentDomain.BaseDirectory
        WriteData(Here, "WmiRepository.xml", Repository("", "",
            {"anna", 2, 1}, {"bert", 7, 2}, {"bert", 2, 3}, {"carl", 3, 1}, {"carl", 3, 1}, {"carl", 3, 1}, {"dora", 2, 20}, {"dora", 2, 20}, {"dora", 2, 20}))
        ' Only types 2 and 7 within fifteen days count. Anna has one and bert two, while carl's
        ' type 3 logons and dora's twenty-day-old ones count none, so bert wins.
        Assert.Equal("NORTHWIND\bert", New ADUtils().GetPrimaryUser)

        WriteData(Here, "WmiRepository.xml", Repository("", "", {"carl", 3, 1}, {"dora", 2, 20}))
        ' With no counted logon left, the answer must come from this registry value.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(LogonUI)
            Key.SetValue("LastLoggedOnUser", "NORTHWIND\erik")
        End Using
        Try
            Assert.Equal("NORTHWIND\erik", New ADUtils().GetPrimaryUser)
        Finally
            ' Deleting the key in Finally keeps a failed assertion from leaving the value behind
            ' for later tests.
            Registry.LocalMachine.DeleteSubKeyTree(LogonUI)
        End Try
    End Sub

    <Fact>
    Public Sub RealTimeProtectionPassesWhenAnyProductIsOnAndAntiVirusInformationTakesTheFirstProduct()
        Dim Here As String = AppDomain.CurrentDomain.BaseDirectory
        ' One reader serves every step, so each property must reread the file written just before
        ' it.
        Dim Reader As New SelvarioConfigReader
        ' 393216 is hex 60000 (off, up to date), 397568 is 61100 (on, up to date) and 397584 is
        ' 61110 (on, out of date).
        WriteData(Here, "WmiRepository.xml", Repository("", AntiVirus(393216)))
        Assert.False(Reader.GenericRealTimeProtection)
        Assert.True(Reader.GenericAntiVirusInformation)
        WriteData(Here, "WmiRepository.xml", Repository("", AntiVirus(393216, 397584)))
        Assert.True(Reader.GenericRealTimeProtection)
        ' With the out-of-date product first, the information check fails even though the second
        ' product is up to date.
        WriteData(Here, "WmiRepository.xml", Repository("", AntiVirus(397584, 393216)))
        Assert.False(Reader.GenericAntiVirusInformation)
        ' With no security-center namespace, both checks must return False.
        WriteData(Here, "WmiRepository.xml", Repository("", ""))
        Assert.False(Reader.GenericRealTimeProtection)
        Assert.False(Reader.GenericAntiVirusInformation)
    End Sub

    <Fact>
    Public Sub WindowsUpdateAgeCountsTheNewestSuccessfulUpdate()
        Dim Reader As New SelvarioConfigReader
        WriteData(AppDomain.CurrentDomain.BaseDirectory, "UpdateHistory.xml", "<history>" &
                  "<update date=""" & Now.AddDays(-2).ToString("s") & """ result=""2"" /><update date=""" & Now.AddDays(-100).ToString("s") & """ result=""2"" /></history>")
        Assert.True(Reader.GenericOSWindowsUpdateLastSuccessNewerThan("30"))
        ' The newest success is two days old, which is within 30 days but not within 1.
        Assert.False(Reader.GenericOSWindowsUpdateLastSuccessNewerThan("1"))
        WriteData(AppDomain.CurrentDomain.BaseDirectory, "UpdateHistory.xml", "<history>" &
                  "<update date=""" & Now.AddDays(-2).ToString("s") & """ result=""4"" /><update date=""" & Now.AddDays(-100).ToString("s") & """ result=""2"" /></history>")
        ' The two-day-old entry has result 4, so it is skipped and the newest success is 100 days
        ' old.
        Assert.False(Reader.GenericOSWindowsUpdateLastSuccessNewerThan("30"))
    End Sub

End Class
