''' <summary>
''' Holds the settings for one task: host, customer ID, job name and description, a unique ID,
''' whether to collect software information, and the WMI classes to query. Each value sits in a
''' private field behind a Protected Friend property, with no validation and no change notification.
''' </summary>
Friend Class TaskParameters

    Private _Host As String
    Private _CustomerID As String
    Private _JobName As String
    Private _JobDescription As String
    Private _UniqueID As String
    ''' <summary>
    ''' Defaults to False, so software information is collected only when a caller sets this.
    ''' </summary>
    Private _GatherSoftwareInformation As Boolean
    ''' <summary>
    ''' Stays Nothing until assigned. The string fields likewise start as Nothing, not empty
    ''' strings.
    ''' </summary>
    Private _WMIClasses As WMIClasses

#Region "Properties"

    Protected Friend Property Host() As String
        Get
            Return Me._Host
        End Get
        Set(ByVal value As String)
            Me._Host = value
        End Set

    End Property
    Protected Friend Property CustomerID() As String
        Get
            Return Me._CustomerID
        End Get
        Set(ByVal value As String)
            Me._CustomerID = value
        End Set

    End Property

    Protected Friend Property JobName() As String
        Get
            Return Me._JobName
        End Get
        Set(ByVal value As String)
            Me._JobName = value
        End Set

    End Property

    Protected Friend Property JobDescription() As String
        Get
            Return Me._JobDescription
        End Get
        Set(ByVal value As String)
            Me._JobDescription = value
        End Set

    End Property

    Protected Friend Property UniqueID() As String
        Get
            Return Me._UniqueID
        End Get
        Set(ByVal value As String)
            Me._UniqueID = value
        End Set

    End Property

    Protected Friend Property GatherSoftwareInformation() As Boolean
        Get
            Return Me._GatherSoftwareInformation
        End Get
        Set(ByVal value As Boolean)
            Me._GatherSoftwareInformation = value
        End Set

    End Property

    Protected Friend Property WMIClasses() As WMIClasses
        Get
            Return Me._WMIClasses
        End Get
        Set(ByVal value As WMIClasses)
            Me._WMIClasses = value
        End Set

    End Property

#End Region

End Class
