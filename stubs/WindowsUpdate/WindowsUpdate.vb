Imports System.Runtime.InteropServices
Imports System.Xml

' Stand-in for the Windows Update Agent's COM object "Microsoft.Update.Session", which
' SelvarioConfigReader creates with CreateObject. It holds only the members called there: an update
' searcher whose history comes from UpdateHistory.xml beside the program, newest first, as the
' agent gives it, each entry with its date and the agent's result code (2 succeeded, 4 failed).
<ComVisible(True), ProgId("Microsoft.Update.Session")>
Public Class UpdateSession

    Public Function CreateUpdateSearcher() As UpdateSearcher
        Return New UpdateSearcher
    End Function

End Class

Public Class UpdateSearcher

    Private ReadOnly History As New List(Of UpdateHistoryEntry)

    Public Sub New()
        Dim Document As New XmlDocument
        Document.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateHistory.xml"))
        For Each Entry As XmlElement In Document.DocumentElement.SelectNodes("update")
            History.Add(New UpdateHistoryEntry(XmlConvert.ToDateTime(Entry.GetAttribute("date"), XmlDateTimeSerializationMode.Local), CInt(Entry.GetAttribute("result"))))
        Next
        History.Sort(Function(First, Second) Second.Date.CompareTo(First.Date))
    End Sub

    Public Function GetTotalHistoryCount() As Integer
        Return History.Count
    End Function

    ''' <summary>
    ''' Count entries from the zero-based StartIndex on, fewer where the history ends.
    ''' </summary>
    Public Function QueryHistory(ByVal StartIndex As Integer, ByVal Count As Integer) As List(Of UpdateHistoryEntry)
        Return History.Skip(StartIndex).Take(Count).ToList
    End Function

End Class

Public Class UpdateHistoryEntry

    Public ReadOnly Property [Date] As Date
    Public ReadOnly Property ResultCode As Integer

    Friend Sub New(ByVal [Date] As Date, ByVal ResultCode As Integer)
        Me.Date = [Date]
        Me.ResultCode = ResultCode
    End Sub

End Class
