' Main records the customers file and port in module fields and then serves one request at a time:
' it blocks on GetContext, calls Serve, and turns any exception from Serve into a 500 reply that
' carries the exception's message. Serve reloads the customers file for each request, so edits to
' it take effect on the next call without a restart. Package downloads and reports are answered
' before the Basic credential check, and only the SOAP queries need credentials. A CustomerID that
' no customer element matches gets an empty, detached element, so its flags read "false" and it
' has no parameters or event rules. Each reply is built as text from escaped elements and written
' by Answer, which sets the length and closes the response; the Port field also goes into the
' package URLs that the version query returns.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

' Stand-in for the profiler web services, written from the generated clients in src/ and their
' callers. It serves HTTPS on a loopback port with Mono's HttpListener (stubs/make-cert.sh places
' the certificate) and answers from one customers file, read again at each request:
' - POST /profilerclient/v107/profilersetupquery, profilerparameterquery,
'   profilereventparameterquery and profilerversionquery: SOAP 1.1 with Basic credentials.
' - POST /profilerclient/v107/profilerreport: a report in Base64, kept in the folder "reports"
'   beside this program when its CheckSum attribute matches, answered "true", else "false".
' - GET /packages/NAME: a package file from the customers file's folder.
' Start: ProfilerServices.exe CUSTOMERS-FILE [PORT], the port 18443 by default.
Module ProfilerServices

    Private Const SetupNamespace As String = "https://profiler.vendor.example/asset/Asset-files/integration/profilerclientsetupquery/1"
    Private Const ParameterNamespace As String = "https://profiler.vendor.example/asset/Asset-files/integration/profilerclientparameterquery/1"
    Private Const CommonNamespace As String = "https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1"
    Private Const EventNamespace As String = "https://asset.dratatro.com/asset/Asset-files/integration/co/profiler/1"
    Private Const VersionNamespace As String = "https://asset.dratatro.com/asset/Asset-files/integration/profilerclientversionquery/1"

    Private CustomersFile As String
    Private Port As String

    Sub Main(ByVal Args As String())
        If Args.Length = 0 Then
            Console.Error.WriteLine("usage: ProfilerServices.exe CUSTOMERS-FILE [PORT]")
            Environment.Exit(1)
        End If
        CustomersFile = Path.GetFullPath(Args(0))
        Port = If(Args.Length > 1, Args(1), "18443")
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("https://localhost:" & Port & "/")
        Listener.Start()
        Console.WriteLine("Profiler services stand-in on https://localhost:" & Port & "/ with " & CustomersFile)
        While True
            Dim Context As HttpListenerContext = Listener.GetContext()
            Try
                Serve(Context)
            Catch ex As Exception
                Console.Error.WriteLine(Context.Request.Url.AbsolutePath & ": " & ex.Message)
                Answer(Context, 500, "text/plain", ex.Message)
            End Try
        End While
    End Sub

    Private Sub Serve(ByVal Context As HttpListenerContext)
        Dim Request As HttpListenerRequest = Context.Request
        Dim Customers As New XmlDocument
        Customers.Load(CustomersFile)
        Dim Services As XmlElement = Customers.DocumentElement
        Dim Name As String = Request.Url.AbsolutePath.TrimEnd("/"c)
        Console.WriteLine(Request.HttpMethod & " " & Name)

        If Request.HttpMethod = "GET" AndAlso Name.StartsWith("/packages/") Then
            Dim Package As String = Path.Combine(Path.GetDirectoryName(CustomersFile), Path.GetFileName(Name))
            If File.Exists(Package) Then
                Answer(Context, 200, "application/octet-stream", File.ReadAllBytes(Package))
            Else
                Answer(Context, 404, "text/plain", "not found")
            End If
            Return
        End If
        If Request.HttpMethod <> "POST" OrElse Not Name.StartsWith("/profilerclient/v107/") Then
            Answer(Context, 404, "text/plain", "not found")
            Return
        End If
        Dim Body As String
        Using Reader As New StreamReader(Request.InputStream, Encoding.UTF8)
            Body = Reader.ReadToEnd()
        End Using
        If Name.EndsWith("/profilerreport") Then
            Answer(Context, 200, "text/plain", If(KeepReport(Body), "true", "false"))
            Return
        End If

        ' The client sends its credentials only after a 401 with a Basic challenge.
        Dim Expected As String = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(Services.GetAttribute("user") & ":" & Services.GetAttribute("password")))
        If Request.Headers("Authorization") <> Expected Then
            Context.Response.AddHeader("WWW-Authenticate", "Basic realm=""profiler""")
            Answer(Context, 401, "text/plain", "unauthorized")
            Return
        End If
        Dim Soap As New XmlDocument
        Soap.LoadXml(Body)
        Dim CustomerID As String = Field(Soap, "CustomerID")
        Dim Customer As XmlElement = Nothing
        For Each Candidate As XmlElement In Services.GetElementsByTagName("customer")
            If String.Equals(Candidate.GetAttribute("id"), CustomerID, StringComparison.OrdinalIgnoreCase) Then Customer = Candidate
        Next
        If Customer Is Nothing Then Customer = Customers.CreateElement("customer")

        Dim Reply As New StringBuilder
        Select Case Name.Substring(Name.LastIndexOf("/"c) + 1)
            Case "profilersetupquery"
                Dim Activated As String = Flag(Customer, "activated")
                Reply.Append("<ProfilerClientSetupQueryResponse>")
                Reply.Append(Element("CustomerID", SetupNamespace, CustomerID))
                Reply.Append("<ProfilerClientSetup xmlns=""" & CommonNamespace & """>")
                Reply.Append(Element("Activated", CommonNamespace, Activated))
                Reply.Append("<ActivationSetup>")
                Reply.Append(Element("ProfilerClientActivated", CommonNamespace, Activated))
                Reply.Append(Element("PerfDataActivated", CommonNamespace, Flag(Customer, "perfData")))
                Reply.Append("</ActivationSetup></ProfilerClientSetup></ProfilerClientSetupQueryResponse>")
            Case "profilerparameterquery"
                Reply.Append("<ProfilerClientParameterQueryResponse>")
                Reply.Append(Element("CustomerID", ParameterNamespace, CustomerID))
                Reply.Append(Element("InstallationID", ParameterNamespace, Field(Soap, "InstallationID")))
                For Each Kind As String In {"ProfilerParameter", "ProfilerClientParameter", "ProfilerClientClass"}
                    For Each Parameter As XmlElement In Customer.GetElementsByTagName(Kind)
                        Reply.Append("<" & Kind & " xmlns=""" & CommonNamespace & """")
                        For Each Attribute As XmlAttribute In Parameter.Attributes
                            Reply.Append(" " & Attribute.Name & "=""" & Escape(Attribute.Value) & """")
                        Next
                        Reply.Append(" />")
                    Next
                Next
                Reply.Append("</ProfilerClientParameterQueryResponse>")
            Case "profilereventparameterquery"
                Reply.Append("<ProfilerEventParameterQueryResponse>")
                For Each Rule As XmlElement In Customer.GetElementsByTagName("ProfilerEventParameter")
                    Reply.Append("<ProfilerEventParameter xmlns=""" & EventNamespace & """>")
                    For Each Part As String In {"LogName", "EventId", "EventLevel", "Source"}
                        Reply.Append(Element(Part, EventNamespace, Rule.GetAttribute(Part)))
                    Next
                    Reply.Append("</ProfilerEventParameter>")
                Next
                Reply.Append("</ProfilerEventParameterQueryResponse>")
            Case "profilerversionquery"
                ' The newest version and its package; without one the caller's version is the newest.
                Dim Newest As XmlElement = CType(Services.SelectSingleNode("version"), XmlElement)
                Dim Version As String = Field(Soap, "VersionNumber")
                Dim Url As String = ""
                Dim UpdateInfo As String = ""
                Dim Checksum As String = ""
                If Newest IsNot Nothing Then
                    Version = Newest.GetAttribute("number")
                    UpdateInfo = Newest.GetAttribute("updateInfo")
                    Url = "https://localhost:" & Port & "/packages/" & Newest.GetAttribute("package")
                    ' A stated checksum stands for a catalogue entry; otherwise it is the file's own.
                    Checksum = Newest.GetAttribute("checksum")
                    If Checksum = "" Then Checksum = Hash256(File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(CustomersFile), Newest.GetAttribute("package"))))
                End If
                Reply.Append("<ProfilerClientVersionQueryResponse>")
                Reply.Append(Element("Version", VersionNamespace, Version))
                Reply.Append(Element("Url", VersionNamespace, Url))
                Reply.Append(Element("UpdateInfo", VersionNamespace, UpdateInfo))
                Reply.Append(Element("Checksum", VersionNamespace, Checksum))
                Reply.Append("</ProfilerClientVersionQueryResponse>")
            Case Else
                Answer(Context, 404, "text/plain", "not found")
                Return
        End Select
        Answer(Context, 200, "text/xml; charset=utf-8", "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" & Reply.ToString & "</s:Body></s:Envelope>")
    End Sub

    ''' <summary>
    ''' Keeps a Base64 report whose CheckSum attribute is the SHA-256 of the report without it.
    ''' </summary>
    Private Function KeepReport(ByVal Body As String) As Boolean
        Dim Report As String
        Try
            Report = Encoding.UTF8.GetString(Convert.FromBase64String(Body.Trim))
        Catch ex As FormatException
            Return False
        End Try
        Dim Stated As Match = Regex.Match(Report, "^<report [^>]*?( CheckSum=""([0-9a-f]*)"")")
        If Not Stated.Success Then Return False
        If Hash256(Encoding.UTF8.GetBytes(Report.Remove(Stated.Groups(1).Index, Stated.Groups(1).Length))) <> Stated.Groups(2).Value Then Return False
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "reports")).FullName
        File.WriteAllText(Path.Combine(Folder, Now.ToString("yyyyMMdd-HHmmssfff") & "-" & Stated.Groups(2).Value.Substring(0, 8) & ".xml"), Report, New UTF8Encoding(False))
        Return True
    End Function

    Private Function Hash256(ByVal Bytes As Byte()) As String
        Using Hash As SHA256 = SHA256.Create()
            Return BitConverter.ToString(Hash.ComputeHash(Bytes)).Replace("-", "").ToLower
        End Using
    End Function

    ''' <summary>
    ''' The text of the first element with this local name, whatever its namespace.
    ''' </summary>
    Private Function Field(ByVal Soap As XmlDocument, ByVal LocalName As String) As String
        Dim Found As XmlNode = Soap.SelectSingleNode("//*[local-name()='" & LocalName & "']")
        Return If(Found Is Nothing, "", Found.InnerText)
    End Function

    Private Function Flag(ByVal Customer As XmlElement, ByVal Name As String) As String
        Return If(Customer.GetAttribute(Name) = "true", "true", "false")
    End Function

    Private Function Element(ByVal Name As String, ByVal [Namespace] As String, ByVal Value As String) As String
        Return "<" & Name & " xmlns=""" & [Namespace] & """>" & Escape(Value) & "</" & Name & ">"
    End Function

    Private Function Escape(ByVal Value As String) As String
        Return System.Security.SecurityElement.Escape(Value)
    End Function

    Private Sub Answer(ByVal Context As HttpListenerContext, ByVal Status As Integer, ByVal ContentType As String, ByVal Text As String)
        Answer(Context, Status, ContentType, Encoding.UTF8.GetBytes(Text))
    End Sub

    Private Sub Answer(ByVal Context As HttpListenerContext, ByVal Status As Integer, ByVal ContentType As String, ByVal Bytes As Byte())
        Context.Response.StatusCode = Status
        Context.Response.ContentType = ContentType
        Context.Response.ContentLength64 = Bytes.Length
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Context.Response.Close()
    End Sub

End Module
