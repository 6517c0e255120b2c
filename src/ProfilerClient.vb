' Fetches profiler settings from two SOAP services, turns caption/value pairs into XML, and
' uploads that XML to a reporting URL. ParameterHelper.GetAllParameters fills four caller-owned
' containers that are passed by reference: WMI classes, configuration rows, per-class last-run
' timestamps and event filters. Collected data travels as lists of PropertyPairs into XMLCreator,
' whose XML property keeps growing across calls, one CRLF-separated fragment per call.
' Connector.UploadXML then posts that text base64-encoded. Each class that inherits
' ProfilerBaseClass logs through the base Log method, using file names set in its constructor.
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Management
Imports System.DirectoryServices


#Region "XMLCreator Class"

''' <summary>
''' One instance can gather several fragments, because each successful call appends to XML instead
''' of replacing it; the result is a list of root elements, not a single document.
''' </summary>
Friend Class XMLCreator
    Inherits ProfilerBaseClass

#Region "Properties"
    ' Begin Property XML 
    Private _XML As String

    ''' <summary>
    ''' Starts as Nothing; Len(Trim(Nothing)) is 0 in VB, so the first fragment is assigned
    ''' directly, with no leading line break.
    ''' </summary>
    Protected Friend Property XML() As String
        Get
            Return _XML
        End Get
        Set(Value As String)
            _XML = Value
        End Set
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds a root element named ElementName with one &lt;item&gt; child per PropertyPairs, each
    ''' usable pair becoming an attribute. Returns True on success and False on any exception, such
    ''' as a caption or ElementName that is not a legal XML name, or a Nothing list. Example: Items
    ''' holding one record {Name=" abc ", Size=""} yields &lt;ElementName&gt;&lt;item Name="abc"
    ''' /&gt;&lt;/ElementName&gt;.
    ''' </summary>
    Protected Friend Function AddElement(ElementName As String, Items As List(Of PropertyPairs)) As Boolean
        Try
            ' Counts the attributes set on the current item, so items that end up empty can be
            ' left out.
            Dim ItemsCount As Long = 0
            Dim Doc As New XmlDocument
            Dim Root As XmlElement
            Dim xmlItem As XmlElement
            '
            ' Create root element of the name specified.
            '
            Root = Doc.CreateElement(ElementName)
            Doc.AppendChild(Root)
            '
            ' Loop through items and add dynamically according to the subtypes and the specific order number.
            '
            For Each Item As PropertyPairs In Items
                ' Created for every record but attached only if at least one attribute was set on
                ' it.
                xmlItem = Doc.CreateElement("item")
                ' Create sub element
                For Each Itm As PropertyPair In Item.Items
                    ' Both operands are evaluated because this is And rather than AndAlso; that is
                    ' harmless here, since IsNothing does not throw.
                    If Not IsNothing(Itm.Caption) And Not IsNothing(Itm.Value) Then
                        Log("AddElement(): " & Itm.Caption & ", " & Itm.Value, LogCategories.DebuggingLog, "")
                        ' Pairs whose caption or value is blank after trimming are skipped, so
                        ' they neither count nor appear.
                        If Len(Trim(Itm.Caption.ToString)) > 0 And Len(Trim(Itm.Value.ToString)) > 0 Then
                            Dim Value As String
                            Value = Trim(Itm.Value.ToString)
                            ' Long values are cut to 1024 characters plus "...", so a
                            ' 2000-character value is stored as 1027 characters.
                            If Len(Value) > 1024 Then
                                Value = Left(Value, 1024) & "..."
                            End If
                            ItemsCount += 1
                            ' Setting the same caption twice in one record overwrites the value,
                            ' so the last duplicate wins.
                            xmlItem.SetAttribute(Itm.Caption.ToString, Value)
                        End If
                    End If
                Next
                ' make sure a proper entry is returned. One item with just a caption should not enter the list.
                If ItemsCount > 0 Then
                    ' DocumentElement is Root here, so the item becomes a child of the named root.
                    Doc.DocumentElement.AppendChild(xmlItem)
                    ' Reset so the next record's count starts at zero; a record that added nothing
                    ' leaves the count at zero anyway.
                    ItemsCount = 0
                End If
            Next
            ' No XML declaration was added, so the string is just the root element and its items.
            Dim XMLString = Doc.OuterXml
            ' XML is assigned only after the whole fragment was built, so a failure part-way
            ' leaves earlier contents untouched.
            If Len(Trim(XML)) = 0 Then
                XML = XMLString
            Else
                XML = XML & Chr(13) & Chr(10) & XMLString
            End If
            '
            Return True
        Catch Ex As Exception
            ' Reached, for example, through an XmlException from an illegal caption; XML keeps its
            ' previous value.
            Log("AddElement(): " & Ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Flattens every pair from every record into attributes of one root element, with no
    ''' &lt;item&gt; children. Root is never appended to Doc, and only its own OuterXml is used.
    ''' Unlike AddElement, individual pairs are not written to the debugging log.
    ''' </summary>
    Protected Friend Function CreateShortXML(ElementName As String, Items As List(Of PropertyPairs)) As Boolean
        Try
            Dim Doc As New XmlDocument
            Dim Root As XmlElement
            '
            ' Create root element of the name specified.
            '
            Root = Doc.CreateElement(ElementName)
            '
            ' Loop through items and add dynamically according to the subtypes and the specific order number.
            '
            For Each Item As PropertyPairs In Items
                ' Records share one element here, so Items [{Name=a},{Name=b}] gives Name="b": a
                ' later duplicate caption overwrites an earlier one.
                For Each Itm As PropertyPair In Item.Items
                    If Not IsNothing(Itm.Caption) And Not IsNothing(Itm.Value) Then
                        If Len(Trim(Itm.Caption.ToString)) > 0 And Len(Trim(Itm.Value.ToString)) > 0 Then
                            Dim Value As String
                            Value = Trim(Itm.Value.ToString)
                            ' Same 1024-character cut and "..." suffix as in AddElement.
                            If Len(Value) > 1024 Then
                                Value = Left(Value, 1024) & "..."
                            End If
                            ' An empty Items list leaves the root with no attributes, and an empty
                            ' element is still appended to XML.
                            Root.SetAttribute(Itm.Caption.ToString, Value)
                        End If
                    End If
                Next
            Next
            '
            Dim XMLString = Root.OuterXml
            ' Appends with CRLF exactly as AddElement does, so both methods can feed the same
            ' accumulated string.
            If Len(Trim(XML)) = 0 Then
                XML = XMLString
            Else
                XML = XML & Chr(13) & Chr(10) & XMLString
            End If
            '
            Return True
        Catch Ex As Exception
            ' Returns False with XML unchanged; callers must check the result to know whether a
            ' fragment was added.
            Log("CreateShortXML(): " & Ex.Message, LogCategories.ExceptionLog, "")
            Return False
        End Try
    End Function

#End Region

End Class

#End Region

#Region "ProfilerClientClass Class"

''' <summary>
''' Pairs a class name with its last-run timestamp as returned by the parameter service.
''' </summary>
Friend Class ProfilerClientClass
#Region "Properties"
    ' Begin Property ClassName 
    Private _ClassName As String

    Protected Friend Property ClassName() As String
        Get
            Return _ClassName
        End Get
        Set(Value As String)
            _ClassName = Value
        End Set
    End Property

    ' Begin Property lastTimestamp 
    Private _lastTimestamp As Date

    Protected Friend Property lastTimestamp() As Date
        Get
            Return _lastTimestamp
        End Get
        Set(Value As Date)
            _lastTimestamp = Value
        End Set
    End Property


#End Region

    Protected Friend Sub New()
        ClassName = ""
        ' This placeholder timestamp is also what GetAllParameters stores when the service sends a
        ' blank timestamp.
        lastTimestamp = DateSerial(1900, 1, 1)
    End Sub
End Class

#End Region

#Region "ProfilerClientClasses Class"

''' <summary>
''' Holds the ProfilerClientClass list that GetAllParameters appends to; the list is created in the
''' constructor, so Items is never Nothing on a new instance.
''' </summary>
Friend Class ProfilerClientClasses
#Region "Properties"
    ' Begin Property Items 
    Private _Items As Generic.List(Of ProfilerClientClass)

    Protected Friend Property Items() As Generic.List(Of ProfilerClientClass)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of ProfilerClientClass))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        Items = New Generic.List(Of ProfilerClientClass)
    End Sub
End Class

#End Region

#Region "EventClass Class"

''' <summary>
''' One event filter from the event parameter service; all four fields are kept as strings and start
''' empty.
''' </summary>
Friend Class EventClass
#Region "Properties"
    ' Begin Property EventID 
    Private _EventID As String

    Protected Friend Property EventID() As String
        Get
            Return _EventID
        End Get
        Set(Value As String)
            _EventID = Value
        End Set
    End Property

    ' Begin Property EventLevel 
    Private _EventLevel As String

    Protected Friend Property EventLevel() As String
        Get
            Return _EventLevel
        End Get
        Set(Value As String)
            _EventLevel = Value
        End Set
    End Property

    ' Begin Property LogName 
    Private _LogName As String

    Protected Friend Property LogName() As String
        Get
            Return _LogName
        End Get
        Set(Value As String)
            _LogName = Value
        End Set
    End Property

    ' Begin Property Source 
    Private _Source As String

    Protected Friend Property Source() As String
        Get
            Return _Source
        End Get
        Set(Value As String)
            _Source = Value
        End Set
    End Property


#End Region

    Protected Friend Sub New()
        EventID = ""
        EventLevel = ""
        LogName = ""
        Source = ""
    End Sub
End Class

#End Region

#Region "EventClasses Class"

''' <summary>
''' Holds the EventClass list filled by GetAllParameters; the list is created in the constructor.
''' </summary>
Friend Class EventClasses
#Region "Properties"
    ' Begin Property Items 
    Private _Items As Generic.List(Of EventClass)

    Protected Friend Property Items() As Generic.List(Of EventClass)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of EventClass))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        Items = New Generic.List(Of EventClass)
    End Sub
End Class

#End Region

#Region "ConfigurationReaderClasses Class"

''' <summary>
''' Holds the ConfigurationReaderClass list filled by GetAllParameters; the list is created in the
''' constructor.
''' </summary>
Friend Class ConfigurationReaderClasses

#Region "Properties"
    ' Begin Property Items 
    Private _Items As Generic.List(Of ConfigurationReaderClass)

    Protected Friend Property Items() As Generic.List(Of ConfigurationReaderClass)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of ConfigurationReaderClass))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        Items = New Generic.List(Of ConfigurationReaderClass)
    End Sub
End Class

#End Region

#Region "ConfigurationReaderClass Class"

''' <summary>
''' One configuration row copied from ProfilerClientParameterType; every field is a string except
''' dayCount, which is converted.
''' </summary>
Friend Class ConfigurationReaderClass
#Region "Properties"
    ' Begin Property ID 
    Private _ID As String

    Protected Friend Property ID() As String
        Get
            Return _ID
        End Get
        Set(Value As String)
            _ID = Value
        End Set
    End Property

    ' Begin Property StrID 
    Private _StrID As String

    Protected Friend Property StrID() As String
        Get
            Return _StrID
        End Get
        Set(Value As String)
            _StrID = Value
        End Set
    End Property

    ' Begin Property p1 
    Private _p1 As String

    Protected Friend Property p1() As String
        Get
            Return _p1
        End Get
        Set(Value As String)
            _p1 = Value
        End Set
    End Property

    ' Begin Property p2 
    Private _p2 As String

    Protected Friend Property p2() As String
        Get
            Return _p2
        End Get
        Set(Value As String)
            _p2 = Value
        End Set
    End Property

    ' Begin Property p3 
    Private _p3 As String

    Protected Friend Property p3() As String
        Get
            Return _p3
        End Get
        Set(Value As String)
            _p3 = Value
        End Set
    End Property

    ' Begin Property dayCount 
    Private _dayCount As Long

    Protected Friend Property dayCount() As Long
        Get
            Return _dayCount
        End Get
        Set(Value As Long)
            _dayCount = Value
        End Set
    End Property


#End Region

    Protected Friend Sub New()
        ID = ""
        StrID = ""
        p1 = ""
        p2 = ""
        p3 = ""
        ' -1 marks a row for which the service sent no numeric dayCount; GetAllParameters
        ' overwrites it only after IsNumeric passes.
        dayCount = -1
    End Sub

End Class

#End Region

#Region "ParameterHelper Class"

Friend Class ParameterHelper
    Inherits ProfilerBaseClass

#Region "Constants"
    Const ReturnFileContents As Boolean = False
#End Region

#Region "GetAllParameters"

    ''' <summary>
    ''' Calls the parameter query service, then the event parameter service, and appends the results
    ''' to the caller's containers. Lists are not cleared first, so a second call with the same
    ''' containers adds duplicate entries. On any exception, WMI, ConfigurationReaders and
    ''' ClientClasses are set to Nothing so the caller can test for failure. Events keeps whatever
    ''' had been added before the failure.
    ''' </summary>
    Protected Friend Sub GetAllParameters(CustomerID As String, InstallationID As String, ByRef WMI As WMIClasses, ByRef ConfigurationReaders As ConfigurationReaderClasses, ByRef ClientClasses As ProfilerClientClasses, ByRef Events As EventClasses)
        '
        ' Get configuration from ProfilerParameterQuery web service.
        '
        ' In response message (Envelope.Body.profilerClientParameterQueryResponse) these
        ' variables are returned:
        '
        ' - WMI name spaces and classes.
        ' - Configuration table data.
        ' - Client class information (previous run).
        '
        Try
            '
            ' Set the HTTPS endpoint to our Windows Asset.
            '
            Dim ServiceBinding As New ServiceModel.BasicHttpBinding(ServiceModel.BasicHttpSecurityMode.Transport)
            ' Transport security means HTTPS, with Basic credentials sent in the HTTP header; the
            ' same binding is reused for the second endpoint.
            ServiceBinding.Name = "BasicHttpBinding_Profiler"
            ServiceBinding.Security.Transport.ClientCredentialType = ServiceModel.HttpClientCredentialType.Basic
            ' EndpointPrefix comes from ProfilerBaseClass, so both service URLs share one base
            ' address.
            Dim ServiceEndPoint As New EndpointAddress(EndpointPrefix & "/profilerclient/v107/profilerparameterquery")
            Dim ProxyClient As New ProfilerClientParameterQuery.profilerClientParameterQueryPortTypeClient(ServiceBinding, ServiceEndPoint)
            Dim request As New ProfilerClientParameterQuery.ProfilerClientParameterQueryRequestType
            Dim response As New ProfilerClientParameterQuery.ProfilerClientParameterQueryResponseType
            '
            ' Request template.
            '
            request.CustomerID = CustomerID
            request.InstallationID = InstallationID
            '
            ' Add credentials to request.
            '
            ProxyClient.ClientCredentials.UserName.UserName = GetUsernameForAuth()
            ProxyClient.ClientCredentials.UserName.Password = GetPasswordForAuth()
            ' Logged before the call, so the request still appears in the log when the call itself
            ' fails.
            LogRequest(request, "ProfilerClient.ProfilerHttp.ParameterHelper", ServiceEndPoint)
            '
            ' Get profiler configuration parameters.
            '
            response = ProxyClient.profilerClientParameterQuery(request)
            ProxyClient.Close()
            '
            ' Split array from response.
            '
            Dim ProfilerParameters As ProfilerClientParameterQuery.ProfilerParameterType() = response.ProfilerParameter
            For Index As Long = LBound(ProfilerParameters) To UBound(ProfilerParameters)
                ' Only entries typed as WMI become WMIClass entries; every other parameter type is
                ' skipped.
                If ProfilerParameters(Index).type = ProfilerClientParameterQuery.ProfilerParameterNameType.WMI Then
                    '
                    ' Retrieve WMI properties for each WMI class.
                    '
                    Dim ThisWMIClass As New WMIClass
                    ThisWMIClass.ClassName = ProfilerParameters(Index).[class]
                    ThisWMIClass.Caption = ProfilerParameters(Index).caption
                    WMI.Items.Add(ThisWMIClass)
                    Log("Retrieved WMIClass:" & ThisWMIClass.ClassName & "," & ThisWMIClass.Caption, LogCategories.DebuggingLog, "")
                End If
            Next
            '
            ' Get configurationreader parameters.
            '
            If Not IsNothing(response.ProfilerClientParameter) Then
                '
                ' Retrieve configurationReader elements.
                '
                For Index As Long = LBound(response.ProfilerClientParameter) To UBound(response.ProfilerClientParameter)
                    Dim Value As New ConfigurationReaderClass
                    Value.ID = response.ProfilerClientParameter(Index).id
                    Value.StrID = response.ProfilerClientParameter(Index).strId
                    Value.p1 = response.ProfilerClientParameter(Index).p1
                    Value.p2 = response.ProfilerClientParameter(Index).p2
                    Value.p3 = response.ProfilerClientParameter(Index).p3
                    ' The proxy delivers dayCount as a string. "7" becomes 7, a missing or
                    ' non-numeric value keeps -1, and "7.6" passes IsNumeric and is rounded to 8
                    ' by the conversion to Long.
                    If IsNumeric(response.ProfilerClientParameter(Index).dayCount) Then
                        Value.dayCount = response.ProfilerClientParameter(Index).dayCount
                    End If
                    ConfigurationReaders.Items.Add(Value)
                    Log("Retrieved GetConfigurationReaderClass:" & Value.StrID & "," & Value.p1 & "," & Value.p2 & "," & Value.p3 & "," & Value.dayCount, LogCategories.DebuggingLog, "")
                Next
            End If
            '
            ' Get Client class element: Lastrun timestamp for each class.
            '
            For Index As Long = LBound(response.ProfilerClientClass) To UBound(response.ProfilerClientClass)
                Dim Value As New ProfilerClientClass
                Value.ClassName = response.ProfilerClientClass(Index).[class]
                ' Trim turns Nothing into "", so a missing or blank timestamp gets the
                ' placeholder; other text is converted implicitly to Date, and text that cannot be
                ' parsed throws into the Catch block.
                If Len(Trim(response.ProfilerClientClass(Index).lastTimestamp)) > 0 Then
                    Value.lastTimestamp = response.ProfilerClientClass(Index).lastTimestamp
                Else
                    Value.lastTimestamp = DateSerial(1900, 1, 1)
                End If
                ClientClasses.Items.Add(Value)
                Log("Retrieved GetProfilerClientClass:" & Value.ClassName & "," & Value.lastTimestamp, LogCategories.DebuggingLog, "")
            Next
            '
            ' Get event parameters.
            '
            '
            ' Set the HTTPS endpoint to our Windows Asset.
            '
            Dim ServiceEndPoint2 As New EndpointAddress(EndpointPrefix & "/profilerclient/v107/profilereventparameterquery")
            Dim ProxyClientEvent As New ProfilerEventParameterQuery.clientEventParameterClient(ServiceBinding, ServiceEndPoint2)
            Dim request_event As New ProfilerEventParameterQuery.ProfilerEventParameterQueryRequestType
            Dim responseEvents As ProfilerEventParameterQuery.ProfilerEventParameterType()
            ' Only CustomerID is sent; this request carries no InstallationID.
            request_event.CustomerID = CustomerID
            '
            ' Add credentials to request.
            '
            ProxyClientEvent.ClientCredentials.UserName.UserName = GetUsernameForAuth()
            ProxyClientEvent.ClientCredentials.UserName.Password = GetPasswordForAuth()
            LogRequest(request_event, "ProfilerClient.ProfilerHttp.ParameterHelper", ServiceEndPoint2)
            '
            ' Obtain events with assigned parameters.
            '
            responseEvents = ProxyClientEvent.ProfilerEventParameterQuery(request_event)
            ' Closed right after the response is read, as with the first proxy.
            ProxyClientEvent.Close()

            ' For Each over a Nothing response throws a NullReferenceException, which is handled
            ' by the Catch block.
            For Each entry As ProfilerEventParameterQuery.ProfilerEventParameterType In responseEvents
                Dim EventElement As New EventClass
                EventElement.EventID = entry.EventId
                EventElement.EventLevel = entry.EventLevel
                EventElement.LogName = entry.LogName
                EventElement.Source = entry.Source
                '
                ' Add to list.
                '
                Events.Items.Add(EventElement)
            Next
            '
            Log("GetAllParameters(): done.", LogCategories.DebuggingLog, "")
        Catch ex As Exception
            ' WMI, ConfigurationReaders and ClientClasses are ByRef, so the Nothing assignments
            ' below replace the caller's references.
            Log("Error in GetAllParameters(): " & ex.Message, LogCategories.ExceptionLog, "")
            WMI = Nothing
            ConfigurationReaders = Nothing
            ClientClasses = Nothing
        End Try
    End Sub

#End Region

#Region "Serialize object to xml"

    ''' <summary>
    ''' Serializes any object with XmlSerializer for its runtime type and returns the text on one
    ''' line. A Nothing argument throws at GetType, and nothing here catches it. Because it writes
    ''' through a StringWriter, the declaration states utf-16.
    ''' </summary>
    Public Shared Function returnSerializedXML(obj As Object) As String
        Dim result As String

        Dim serializer As New XmlSerializer(obj.GetType())
        Dim output As New StringBuilder()

        Using writer As New StringWriter(output)
            serializer.Serialize(writer, obj)
        End Using

        ' Only CRLF pairs are removed; the indentation spaces the serializer writes between
        ' elements remain.
        result = output.ToString().Replace(ControlChars.CrLf, "")

        Return result
    End Function

#End Region


    Protected Friend Sub New()
        ' The base class uses these names for this helper's exception, information and debugging
        ' logs.
        ExceptionLogFileName = "ProfilerParameterHelperException.log"
        InformationLogFileName = "ProfilerParameterHelperInformation.log"
        DebuggingLogFileName = "ProfilerParameterHelperDebugging.log"
    End Sub

End Class

#End Region

#Region "PropertyPairs Class"

''' <summary>
''' One record; XMLCreator.AddElement turns each instance into one &lt;item&gt; element.
''' </summary>
Friend Class PropertyPairs
#Region "Properties"
    ' Begin Property Items 
    Private _Items As Generic.List(Of PropertyPair)

    Protected Friend Property Items() As Generic.List(Of PropertyPair)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of PropertyPair))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        ' The list is created here, so the XMLCreator loops can run over Items without a Nothing
        ' check.
        Items = New Generic.List(Of PropertyPair)
    End Sub

End Class

#End Region

#Region "PropertyPair Class"

''' <summary>
''' Caption becomes an XML attribute name and Value its content, so Caption must be a legal XML name
''' for the XMLCreator calls to succeed.
''' </summary>
Friend Class PropertyPair
#Region "Properties"
    ' Begin Property Caption 
    '
    Private _Caption As String

    Protected Friend Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(Value As String)
            _Caption = Value
        End Set
    End Property

    ' Begin Property Value 
    Private _Value As String

    Protected Friend Property Value() As String
        Get
            Return _Value
        End Get
        Set(Value As String)
            _Value = Value
        End Set
    End Property


#End Region

    Protected Friend Sub New()
        Caption = ""
        Value = ""
    End Sub

End Class

#End Region

#Region "WMIClass Class"

''' <summary>
''' A WMI class name and its caption, filled from ProfilerParameter entries of type WMI.
''' </summary>
Friend Class WMIClass

#Region "Properties"
    ' Begin Property ClassName 
    Private _ClassName As String

    Protected Friend Property ClassName() As String
        Get
            Return _ClassName
        End Get
        Set(Value As String)
            _ClassName = Value
        End Set
    End Property

    ' Begin Property Caption 
    '
    Private _Caption As String

    Protected Friend Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(Value As String)
            _Caption = Value
        End Set
    End Property


#End Region

    Protected Friend Sub New()
        ClassName = ""
        Caption = ""
    End Sub

End Class

#End Region

#Region "WMIClasses Class"

''' <summary>
''' Holds the WMIClass list filled by GetAllParameters; the list is created in the constructor.
''' </summary>
Friend Class WMIClasses
#Region "Properties"
    ' Begin Property Items 
    Private _Items As Generic.List(Of WMIClass)

    Protected Friend Property Items() As Generic.List(Of WMIClass)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of WMIClass))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        Items = New Generic.List(Of WMIClass)
    End Sub

End Class

#End Region

#Region "DataContainer Class"

''' <summary>
''' A list of records with the same shape as the Items argument of the XMLCreator methods.
''' </summary>
Friend Class DataContainer
#Region "Properties"
    Private _Items As Generic.List(Of PropertyPairs)

    Protected Friend Property Items() As Generic.List(Of PropertyPairs)
        Get
            Return _Items
        End Get
        Set(Value As Generic.List(Of PropertyPairs))
            _Items = Value
        End Set
    End Property


#End Region

    Public Sub New()
        Items = New Generic.List(Of PropertyPairs)
    End Sub
End Class

#End Region

#Region "Connector Class"

Friend Class Connector
    Inherits ProfilerBaseClass

#Region "Protected functions"

    ''' <summary>
    ''' Gets the target URL from GetReportingURL, posts the XML as base64 of its UTF-8 bytes, and
    ''' returns True only when the trimmed, lower-cased reply is exactly "true". Example: a reply of
    ''' " TRUE" followed by CRLF becomes "true" and returns True, while any other text returns
    ''' False.
    ''' </summary>
    Protected Friend Function UploadXML(xml As String) As Boolean
        Try
            '
            ' Retrieve automatically from web and depending on state (testrun or live).
            '
            Dim ReportingURL As String = GetReportingURL(xml)
            '
            ' Check URL.
            '
            If Len(Trim(ReportingURL)) = 0 Then
                '
                ' The CustomerID is not a valid one. This means a valid retrieval of a ReportingURL.
                ' Normally this situation would not occur.
                '
                Log("UploadXML(): CustomerID was not valid, when calling GetReportingURL().", LogCategories.DebuggingLog, "")
                ' Nothing is uploaded when no URL was returned.
                Return False
            End If
            '
            ' Prepare upload and get result.
            '
            Dim Client As System.Net.WebClient
            Dim AssetResult As String
            Dim bytesToBase64 As Byte()

            Client = New WebClient
            ' The body is the bare base64 string, not key=value pairs, even though this header is
            ' set.
            Client.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            bytesToBase64 = Encoding.UTF8.GetBytes(xml)
            ' Encoding as UTF-8 first means non-ASCII characters survive the base64 step and can
            ' be decoded again on the other side.
            xml = Convert.ToBase64String(bytesToBase64)
            '
            AssetResult = LCase(Trim(Client.UploadString(ReportingURL, xml)))
            '
            Log("UploadXML(): " & AssetResult, LogCategories.DebuggingLog, "")
            '
            If AssetResult = "true" Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Log("Error in UploadXML(): " & Ex.Message, LogCategories.ExceptionLog, "")
            ' Jumps to the common exit below, which returns False just as a direct Return would.
            GoTo ExitFunction
        End Try
ExitFunction:
        Return False
    End Function

#End Region


    Protected Friend Sub New()
        ' The base class uses these names for this connector's exception, information and
        ' debugging logs.
        ExceptionLogFileName = "ProfilerConnectorException.log"
        InformationLogFileName = "ProfilerConnectorInformation.log"
        DebuggingLogFileName = "ProfilerConnectorDebugging.log"
    End Sub
End Class

#End Region
