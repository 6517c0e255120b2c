Imports Xunit

''' <summary>
''' The rules of ProfilerBaseClass and XMLCreator that every run and every report section rest on.
''' </summary>
Public Class BaseClassTests

    ''' <summary>
    ''' A GUID in the usual 8-4-4-4-12 form passes; one cut after three groups, the empty string and
    ''' Nothing all give False rather than an exception.
    ''' </summary>
    <Fact>
    Public Sub CustomerIDIsValidOnlyWhenItIsAGuid()
        Dim Base As New ProfilerBaseClass
        Assert.True(Base.IsValidCustomerID("3f2504e0-4f89-11d3-9a0c-0305e82c3301"))
        Assert.False(Base.IsValidCustomerID("3f2504e0-4f89-11d3-9a0c"))
        Assert.False(Base.IsValidCustomerID(""))
        Assert.False(Base.IsValidCustomerID(Nothing))
    End Sub

    ''' <summary>
    ''' Both expected values are 64 lower-case hex digits; "ä" lies outside ASCII, so its digest
    ''' pins the UTF-8 bytes of the text.
    ''' </summary>
    <Fact>
    Public Sub ChecksumIsTheLowerCaseSha256OfTheUtf8Text()
        Dim Base As New ProfilerBaseClass
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", Base.GetChecksum("abc"))
        Assert.Equal("33e6d73fee82904c8d7afb78de1154d1e8dc2a0edb08120e63df5b9385c2d9cc", Base.GetChecksum("ä"))
    End Sub

    ''' <summary>
    ''' The URL is EndpointPrefix with a fixed path, given only when the root's CustomerID is a
    ''' valid ID; a non-GUID value and a missing attribute both yield "".
    ''' </summary>
    <Fact>
    Public Sub ReportingURLNeedsAValidCustomerIDOnTheReport()
        Dim Base As New ProfilerBaseClass
        Assert.Equal(Base.EndpointPrefix & "/profilerclient/v107/profilerreport",
                     Base.GetReportingURL("<report Type=""Client"" CustomerID=""3f2504e0-4f89-11d3-9a0c-0305e82c3301""><Bios /></report>"))
        Assert.Equal("", Base.GetReportingURL("<report Type=""Client"" CustomerID=""customer""><Bios /></report>"))
        Assert.Equal("", Base.GetReportingURL("<report Type=""Client""><Bios /></report>"))
    End Sub

    <Fact>
    Public Sub InstallationIDIsMadeOnceAndKept()
        Dim Base As New ProfilerBaseClass
        ' Clearing the setting makes the first call create an ID; the second call must find it and
        ' keep it.
        Global.ProfilerClient.My.MySettings.Default.InstallationID = ""
        Base.CheckInstallationID()
        Dim First As String = Base.GetInstallationIDSetting
        Assert.True(Base.IsValidCustomerID(First))
        Base.CheckInstallationID()
        Assert.Equal(First, Base.GetInstallationIDSetting)
    End Sub

    <Fact>
    Public Sub NonActivatedCounterRisesAndIsZeroed()
        Dim Base As New ProfilerBaseClass
        ' Zeroing first gives a known start, since the default settings object is shared by every
        ' test in this process.
        Base.ZeroNonActivatedCounter()
        Base.IncNonActivatedCounter()
        Base.IncNonActivatedCounter()
        Assert.Equal(2, Base.GetNonActivatedCounter)
        Base.ZeroNonActivatedCounter()
        Assert.Equal(0, Base.GetNonActivatedCounter)
    End Sub

    ''' <summary>
    ''' Builds one row from alternating caption and value strings, so Pairs needs an even length.
    ''' </summary>
    Private Shared Function Row(ParamArray Pairs As String()) As PropertyPairs
        Dim Result As New PropertyPairs
        For Index As Integer = 0 To Pairs.Length - 1 Step 2
            Dim Pair As New PropertyPair
            Pair.Caption = Pairs(Index)
            Pair.Value = Pairs(Index + 1)
            Result.Items.Add(Pair)
        Next
        Return Result
    End Function

    <Fact>
    Public Sub AnInvalidCaptionGivesFalseAndLeavesTheXMLAsItWas()
        Dim XML As New XMLCreator
        ' A value of one space adds no attribute, so only Name appears.
        Assert.True(XML.AddElement("Bios", New List(Of PropertyPairs) From {Row("Name", "Acme", "Blank", " ")}))
        Assert.Equal("<Bios><item Name=""Acme"" /></Bios>", XML.XML)
        ' A caption with a space fails the whole element and leaves the XML built so far
        ' unchanged.
        Assert.False(XML.AddElement("Disk", New List(Of PropertyPairs) From {Row("Total Size", "1")}))
        Assert.Equal("<Bios><item Name=""Acme"" /></Bios>", XML.XML)
    End Sub

    <Fact>
    Public Sub AValueOver1024CharactersIsCut()
        Dim XML As New XMLCreator
        ' Of 2000 characters the first 1024 are kept and "..." is added; the space after the
        ' closing quote is the one before "/>".
        Assert.True(XML.AddElement("Bios", New List(Of PropertyPairs) From {Row("Name", New String("x"c, 2000))}))
        Assert.Contains("Name=""" & New String("x"c, 1024) & "..."" ", XML.XML)
    End Sub

End Class
