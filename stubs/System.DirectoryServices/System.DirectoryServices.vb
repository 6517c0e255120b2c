Imports System.Security.Principal
Imports System.Xml

' Stand-in for the WinNT directory provider of the framework's System.DirectoryServices; Mono's
' knows only LDAP. It holds only the members that ProfilerClient calls: the entry
' "WinNT://MACHINE,Computer" of this machine has the local accounts of LocalAccounts.xml, beside the
' program, as its children, and an account's InvokeGet("objectSID") gives its SID as bytes.
Namespace System.DirectoryServices

    Public Class DirectoryEntry

        Private ReadOnly Account As XmlElement

        Public Sub New(ByVal Path As String)
            If Not Path.Equals("WinNT://" & Environment.MachineName & ",Computer", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only this machine's WinNT entry is known: " & Path)
            End If
        End Sub

        Private Sub New(ByVal Account As XmlElement)
            Me.Account = Account
        End Sub

        Public ReadOnly Property Children As DirectoryEntries
            Get
                Dim Accounts As New XmlDocument
                Accounts.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LocalAccounts.xml"))
                Dim Result As New DirectoryEntries
                For Each Child As XmlElement In Accounts.DocumentElement.SelectNodes("account")
                    Result.Items.Add(New DirectoryEntry(Child))
                Next
                Return Result
            End Get
        End Property

        Public Function InvokeGet(ByVal PropertyName As String) As Object
            If Account Is Nothing OrElse Not PropertyName.Equals("objectSID", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Unknown property: " & PropertyName)
            End If
            Dim Sid As New SecurityIdentifier(Account.GetAttribute("sid"))
            Dim Bytes(Sid.BinaryLength - 1) As Byte
            Sid.GetBinaryForm(Bytes, 0)
            Return Bytes
        End Function

    End Class

    Public Class DirectoryEntries
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of DirectoryEntry)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

    End Class

End Namespace
