Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.Win32

' Stand-in for Windows Management Instrumentation (the framework's System.Management), which Mono
' does not implement. It holds only the members that ProfilerClient calls. Namespaces, classes with
' their properties in order, and instances with their values come from the repository file
' WmiRepository.xml beside the program. Queries "SELECT * FROM class [WHERE a = x AND b > y]" are
' evaluated over it; class, property and namespace names match without regard to case, as in WMI.
' StdRegProv's EnumKey and GetStringValue answer from the registry.
Namespace System.Management

    Public Enum ImpersonationLevel
        Impersonate = 3
    End Enum

    Public Enum AuthenticationLevel
        Packet = 4
    End Enum

    ''' <summary>
    ''' Nothing in this stub reads these options, so they have no effect; the framework uses them
    ''' when it connects.
    ''' </summary>
    Public Class ConnectionOptions
        Public Property Impersonation As ImpersonationLevel
        Public Property Authentication As AuthenticationLevel
        Public Property EnablePrivileges As Boolean
    End Class

    Public Class ManagementPath
        Public Property Server As String = "."
        Public Property NamespacePath As String = "root\cimv2"
    End Class

    Public Class ManagementScope
        Public Property Path As New ManagementPath
        Public Property Options As New ConnectionOptions

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Path is "\\SERVER\NAMESPACE"; every server is this machine.
        ''' </summary>
        Public Sub New(ByVal Path As String, ByVal Options As ConnectionOptions)
            ' A path without the leading \\SERVER, such as "root\cimv2", which the framework
            ' accepts, fails this match here and leaves Server and NamespacePath as empty strings.
            Dim Parts As Match = Regex.Match(Path, "^\\\\([^\\]+)\\(.+)$")
            Me.Path.Server = Parts.Groups(1).Value
            Me.Path.NamespacePath = Parts.Groups(2).Value
            Me.Options = Options
        End Sub

        Public Sub Connect()
            ' Connecting only checks the repository for the namespace; an unknown one throws
            ' ArgumentException here, where the framework throws ManagementException.
            Repository.FindNamespace(Path.NamespacePath)
        End Sub
    End Class

    Public Class ObjectQuery
        Public Property QueryString As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal QueryString As String)
            Me.QueryString = QueryString
        End Sub
    End Class

    Public Class ObjectGetOptions
        Public Property UseAmendedQualifiers As Boolean
    End Class

    Public Class PropertyData
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Friend Sub New(ByVal Name As String, ByVal Value As Object)
            Me.Name = Name
            Me.Value = Value
        End Sub
    End Class

    Public Class PropertyDataCollection
        Implements IEnumerable(Of PropertyData)

        Private ReadOnly Items As New List(Of PropertyData)

        Default Public ReadOnly Property Item(ByVal Name As String) As PropertyData
            Get
                Dim Found As PropertyData = Items.Find(Function(Candidate) String.Equals(Candidate.Name, Name, StringComparison.OrdinalIgnoreCase))
                ' An unknown property throws ArgumentException here, where the framework throws
                ' ManagementException.
                If Found Is Nothing Then Throw New ArgumentException("Not found: " & Name)
                Return Found
            End Get
        End Property

        Friend Sub Add(ByVal Name As String, ByVal Value As Object)
            Items.Add(New PropertyData(Name, Value))
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of PropertyData) Implements IEnumerable(Of PropertyData).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementBaseObject
        Implements IDisposable

        Public ReadOnly Property Properties As New PropertyDataCollection

        Default Public ReadOnly Property Item(ByVal PropertyName As String) As Object
            Get
                Return Properties(PropertyName).Value
            End Get
        End Property

        Public Sub SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As Object)
            Properties(PropertyName).Value = PropertyValue
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
    End Class

    ''' <summary>
    ''' A class of the repository: Properties lists its definition, with no values. StdRegProv's
    ''' methods are answered from the registry.
    ''' </summary>
    Public Class ManagementClass
        Inherits ManagementObject

        Private ReadOnly ClassName As String
        Public Property Options As New ObjectGetOptions
        Public Property Scope As New ManagementScope

        Public Sub New(ByVal ClassName As String)
            Me.ClassName = ClassName
            If Not ClassName.Equals("StdRegProv", StringComparison.OrdinalIgnoreCase) Then
                For Each Definition As XmlElement In Repository.FindClass(Scope.Path.NamespacePath, ClassName).SelectNodes("property")
                    Properties.Add(Definition.GetAttribute("name"), Nothing)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Any method name gets the same three in-parameters here; the framework gives the named
        ''' method's own.
        ''' </summary>
        Public Function GetMethodParameters(ByVal MethodName As String) As ManagementBaseObject
            Dim Parameters As New ManagementBaseObject
            For Each Name As String In {"hDefKey", "sSubKeyName", "sValueName"}
                Parameters.Properties.Add(Name, Nothing)
            Next
            Return Parameters
        End Function

        Public Function InvokeMethod(ByVal MethodName As String, ByVal InParameters As ManagementBaseObject, ByVal Options As Object) As ManagementBaseObject
            If Not ClassName.Equals("StdRegProv", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Method not found: " & ClassName & "." & MethodName)
            Dim Hive As RegistryKey
            ' Only HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE are served; other hives that
            ' StdRegProv knows, such as HKEY_USERS, throw ArgumentException here.
            Select Case CLng(InParameters("hDefKey"))
                Case &H80000001L
                    Hive = Registry.CurrentUser
                Case &H80000002L
                    Hive = Registry.LocalMachine
                Case Else
                    Throw New ArgumentException("Invalid parameter: hDefKey")
            End Select
            Dim Result As New ManagementBaseObject
            Result.Properties.Add("ReturnValue", 0)
            Using Key As RegistryKey = Hive.OpenSubKey(CStr(InParameters("sSubKeyName")).TrimEnd("\"c), False)
                ' As in WMI, a missing key gives ReturnValue 2 and no out value.
                If Key Is Nothing Then Result.SetPropertyValue("ReturnValue", 2)
                Select Case MethodName.ToLowerInvariant
                    Case "enumkey"
                        Result.Properties.Add("sNames", If(Key Is Nothing, Nothing, Key.GetSubKeyNames))
                    Case "getstringvalue"
                        Result.Properties.Add("sValue", If(Key Is Nothing, Nothing, TryCast(Key.GetValue(CStr(InParameters("sValueName"))), String)))
                    Case Else
                        Throw New NotSupportedException("Method not found: StdRegProv." & MethodName)
                End Select
            End Using
            Return Result
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementObject), IDisposable

        Friend ReadOnly Items As New List(Of ManagementObject)

        Public Function GetEnumerator() As IEnumerator(Of ManagementObject) Implements IEnumerable(Of ManagementObject).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly Scope As ManagementScope
        Private ReadOnly Query As ObjectQuery

        Public Sub New(ByVal QueryString As String)
            Me.New(New ManagementScope, New ObjectQuery(QueryString))
        End Sub

        Public Sub New(ByVal NamespacePath As String, ByVal QueryString As String)
            Me.New(New ManagementScope(NamespacePath, New ConnectionOptions), New ObjectQuery(QueryString))
        End Sub

        Public Sub New(ByVal Scope As ManagementScope, ByVal Query As ObjectQuery)
            Me.Scope = Scope
            Me.Query = Query
        End Sub

        ''' <summary>
        ''' The instances of the queried class that meet every condition of the WHERE clause.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            ' Only SELECT * from one class, with = or > conditions joined by AND, parses; other
            ' WQL, such as a property list, OR, LIKE or <, throws ArgumentException here.
            Dim Parsed As Match = Regex.Match(Query.QueryString, "^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(.+?))?\s*$", RegexOptions.IgnoreCase)
            If Not Parsed.Success Then Throw New ArgumentException("Invalid query: " & Query.QueryString)
            Dim Conditions As New List(Of Match)
            If Parsed.Groups(2).Success Then
                For Each Condition As String In Regex.Split(Parsed.Groups(2).Value, "\s+and\s+", RegexOptions.IgnoreCase)
                    Dim Parts As Match = Regex.Match(Condition, "^(\w+)\s*(=|>)\s*(?:'([^']*)'|""([^""]*)""|(\S+))$")
                    If Not Parts.Success Then Throw New ArgumentException("Invalid query: " & Query.QueryString)
                    Conditions.Add(Parts)
                Next
            End If
            Dim Result As New ManagementObjectCollection
            Dim Definition As XmlElement = Repository.FindClass(Scope.Path.NamespacePath, Parsed.Groups(1).Value)
            For Each Instance As XmlElement In Definition.SelectNodes("instance")
                Dim Found As ManagementObject = Repository.Read(Definition, Instance)
                If Conditions.All(Function(Condition) Meets(Found, Condition)) Then Result.Items.Add(Found)
            Next
            Return Result
        End Function

        Private Shared Function Meets(ByVal Found As ManagementObject, ByVal Condition As Match) As Boolean
            Dim Value As Object = Found(Condition.Groups(1).Value)
            If Value Is Nothing Then Return False
            Dim Literal As String = Condition.Groups(3).Value & Condition.Groups(4).Value & Condition.Groups(5).Value
            Dim Left, Right As Double
            Dim Order As Integer
            ' When both sides parse as numbers they compare as numbers whatever the property's
            ' type: a string value "10" against '9' gives Order 1, so > holds, while WMI compares
            ' a string property as text.
            If Double.TryParse(CStr(Value), NumberStyles.Float, CultureInfo.InvariantCulture, Left) AndAlso Double.TryParse(Literal, NumberStyles.Float, CultureInfo.InvariantCulture, Right) Then
                Order = Left.CompareTo(Right)
            Else
                Order = String.Compare(CStr(Value), Literal, StringComparison.OrdinalIgnoreCase)
            End If
            Return If(Condition.Groups(2).Value = "=", Order = 0, Order > 0)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class ManagementDateTimeConverter
        Private Sub New()
        End Sub

        ''' <summary>
        ''' yyyymmddHHMMSS.mmmmmm+UUU, UUU being the offset from UTC in minutes.
        ''' </summary>
        Public Shared Function ToDmtfDateTime(ByVal [Date] As DateTime) As String
            Dim Offset As TimeSpan = If([Date].Kind = DateTimeKind.Utc, TimeSpan.Zero, TimeZoneInfo.Local.GetUtcOffset([Date]))
            Return [Date].ToString("yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture) & If(Offset < TimeSpan.Zero, "-", "+") & CInt(Math.Abs(Offset.TotalMinutes)).ToString("000")
        End Function
    End Class

    ''' <summary>
    ''' The repository file: namespace elements (name) holding class elements (name) with property
    ''' elements (name, array="true" for arrays) in order and instance elements, whose attributes
    ''' hold the values and whose child elements, named by the property, the items of arrays.
    ''' </summary>
    Friend Module Repository

        Friend Function FindNamespace(ByVal NamespacePath As String) As XmlElement
            Dim Document As New XmlDocument
            Document.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WmiRepository.xml"))
            For Each Candidate As XmlElement In Document.DocumentElement.SelectNodes("namespace")
                If Candidate.GetAttribute("name").Equals(NamespacePath, StringComparison.OrdinalIgnoreCase) Then Return Candidate
            Next
            Throw New ArgumentException("Invalid namespace: " & NamespacePath)
        End Function

        Friend Function FindClass(ByVal NamespacePath As String, ByVal ClassName As String) As XmlElement
            For Each Candidate As XmlElement In FindNamespace(NamespacePath).SelectNodes("class")
                If Candidate.GetAttribute("name").Equals(ClassName, StringComparison.OrdinalIgnoreCase) Then Return Candidate
            Next
            Throw New ArgumentException("Invalid class: " & ClassName)
        End Function

        Friend Function Read(ByVal Definition As XmlElement, ByVal Instance As XmlElement) As ManagementObject
            Dim Result As New ManagementObject
            For Each [Property] As XmlElement In Definition.SelectNodes("property")
                Dim Name As String = [Property].GetAttribute("name")
                Dim Value As Object = Nothing
                If [Property].GetAttribute("array") = "true" Then
                    Dim Items As New List(Of String)
                    For Each Child As XmlElement In Instance.ChildNodes.OfType(Of XmlElement)
                        If Child.Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then Items.Add(Child.InnerText)
                    Next
                    If Items.Count > 0 Then Value = Items.ToArray
                Else
                    For Each Attribute As XmlAttribute In Instance.Attributes
                        ' Each scalar value is the attribute's text and each array item a string,
                        ' where WMI gives the property's own type, such as UInt32 or Boolean.
                        If Attribute.Name.Equals(Name, StringComparison.OrdinalIgnoreCase) Then Value = Attribute.Value
                    Next
                End If
                Result.Properties.Add(Name, Value)
            Next
            Return Result
        End Function

    End Module

End Namespace
