Imports System.Xml

' Stand-in for the Windows Event Log reader (System.Diagnostics.Eventing.Reader in the framework's
' System.Core), which Mono lacks. It holds only the members that ProfilerClient calls. The logs and
' their events, in Windows' event XML, come from EventLog.xml beside the program; a reader gives a
' log's events in the file's order. Every query is "*", all events of the log.
Namespace System.Diagnostics.Eventing.Reader

    Public Enum PathType
        LogName = 1
    End Enum

    Public Enum StandardEventLevel
        [Error] = 2
    End Enum

    Public Class EventLogNotFoundException
        Inherits Exception

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class EventLogQuery
        Friend ReadOnly Path As String

        Public Sub New(ByVal Path As String, ByVal PathType As PathType, ByVal Query As String)
            Me.Path = Path
        End Sub
    End Class

    Public Class EventLogReader
        Implements IDisposable

        Private ReadOnly Events As New Queue(Of XmlElement)

        ''' <summary>
        ''' A log that EventLog.xml does not hold throws EventLogNotFoundException, as Windows does
        ''' for a missing log.
        ''' </summary>
        Public Sub New(ByVal EventQuery As EventLogQuery)
            Dim Logs As New XmlDocument
            Logs.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EventLog.xml"))
            For Each Log As XmlElement In Logs.DocumentElement.SelectNodes("log")
                If String.Equals(Log.GetAttribute("name"), EventQuery.Path, StringComparison.OrdinalIgnoreCase) Then
                    For Each Item As XmlNode In Log.ChildNodes
                        If TypeOf Item Is XmlElement Then Events.Enqueue(CType(Item, XmlElement))
                    Next
                    Return
                End If
            Next
            Throw New EventLogNotFoundException("The specified channel could not be found: " & EventQuery.Path)
        End Sub

        ''' <summary>
        ''' The next event, or Nothing after the last one.
        ''' </summary>
        Public Function ReadEvent() As EventRecord
            Return If(Events.Count = 0, Nothing, New EventRecord(Events.Dequeue()))
        End Function

        ''' <summary>
        ''' Drops the events not yet read.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Events.Clear()
        End Sub

    End Class

    Public Class EventRecord

        Private Const EventNamespace As String = "http://schemas.microsoft.com/win/2004/08/events/event"
        Private ReadOnly [Event] As XmlElement

        Friend Sub New(ByVal [Event] As XmlElement)
            Me.Event = [Event]
        End Sub

        Private Function SystemField(ByVal Name As String) As XmlElement
            Return [Event].Item("System", EventNamespace).Item(Name, EventNamespace)
        End Function

        Public ReadOnly Property Id As Integer
            Get
                Return CInt(SystemField("EventID").InnerText)
            End Get
        End Property

        Public ReadOnly Property Level As Byte?
            Get
                Return CByte(SystemField("Level").InnerText)
            End Get
        End Property

        ''' <summary>
        ''' SystemTime is UTC; the time is given in local time, as .NET gives it.
        ''' </summary>
        Public ReadOnly Property TimeCreated As Date?
            Get
                Return DateTimeOffset.Parse(SystemField("TimeCreated").GetAttribute("SystemTime"), Globalization.CultureInfo.InvariantCulture).LocalDateTime
            End Get
        End Property

        Public ReadOnly Property ProviderName As String
            Get
                Return SystemField("Provider").GetAttribute("Name")
            End Get
        End Property

        Public Function ToXml() As String
            Return [Event].OuterXml
        End Function

    End Class

End Namespace
