Imports System.Runtime.InteropServices
Imports System.Xml

' Stand-in for Active Directory as ADUtils reaches it: the COM object "ADSystemInfo", which
' CreateObject finds in the program's folder, and binding "LDAP://DN" with GetObject, which Mono
' cannot do. This machine's distinguished name and the directory's objects come from
' ActiveDirectory.xml beside the program.
<ComVisible(True), ProgId("ADSystemInfo")>
Public Class ADSystemInfo

    ''' <summary>
    ''' This computer's distinguished name in the domain.
    ''' </summary>
    Public ReadOnly Property ComputerName As String
        Get
            Return DirectoryObject.Load().DocumentElement.GetAttribute("computer")
        End Get
    End Property

End Class

Public Class DirectoryObject

    Private ReadOnly DistinguishedName As String

    Friend Sub New(ByVal DistinguishedName As String)
        Me.DistinguishedName = DistinguishedName
    End Sub

    Friend Shared Function Load() As XmlDocument
        Dim Directory As New XmlDocument
        Directory.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ActiveDirectory.xml"))
        Return Directory
    End Function

    ''' <summary>
    ''' The ADsPath of the container: the DN without its first part, which ends at the first comma
    ''' that no backslash escapes.
    ''' </summary>
    Public ReadOnly Property Parent As String
        Get
            Dim Index As Integer = 0
            While DistinguishedName(Index) <> ","c
                If DistinguishedName(Index) = "\"c Then Index += 1
                Index += 1
            End While
            Return "LDAP://" & DistinguishedName.Substring(Index + 1)
        End Get
    End Property

End Class

Namespace ProfilerClient

    ''' <summary>
    ''' Takes the place of Microsoft.VisualBasic's GetObject for ProfilerClient's unqualified calls.
    ''' </summary>
    Public Module ActiveDirectoryBinding

        ''' <summary>
        ''' "LDAP://DN" gives the directory object of that DN; a DN that the directory does not hold,
        ''' or any other path, fails as binding fails on Windows.
        ''' </summary>
        Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
            If PathName IsNot Nothing AndAlso PathName.StartsWith("LDAP://") Then
                Dim DistinguishedName As String = PathName.Substring("LDAP://".Length)
                For Each Entry As XmlElement In DirectoryObject.Load().DocumentElement.SelectNodes("object")
                    If String.Equals(Entry.GetAttribute("dn"), DistinguishedName, StringComparison.OrdinalIgnoreCase) Then Return New DirectoryObject(DistinguishedName)
                Next
                Throw New COMException("There is no such object on the server: " & PathName)
            End If
            Throw New COMException("Cannot bind to " & PathName)
        End Function

    End Module

End Namespace
