Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace ProfilerClientVersionQuery
    
    ''' <summary>
    ''' Version report from the agent. The five strings go out in the fixed order CustomerID,
    ''' Framework, OS, VersionNumber, InstallationID, so InstallationID comes last, unlike in the
    ''' other requests. Values are free text that nothing here validates, and Nothing values are
    ''' left out of the message.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientversionquery/1")>  _
    Public Class ProfilerClientVersionQueryRequestType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Every backing field starts as Nothing, so a new instance carries no values until a
        ''' setter or the deserializer assigns one.
        ''' </summary>
        Private customerIDField As String
        
        Private frameworkField As String
        
        Private osField As String
        
        Private versionNumberField As String
        
        Private installationIDField As String
        
        ''' <summary>
        ''' XmlSerializer requires an Order on every serialized member once any member has one, so a
        ''' new property needs one too; for example, Order:=5 would place it after InstallationID.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
                ' The event fires on every assignment, even when the value is unchanged, and the
                ' string must match the property name exactly or bound listeners will not refresh.
                Me.RaisePropertyChanged("CustomerID")
            End Set
        End Property
        
        ''' <summary>
        ''' The XML element name comes from the property name, so renaming Framework changes the
        ''' element that is written and read.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Framework() As String
            Get
                Return Me.frameworkField
            End Get
            Set
                Me.frameworkField = value
                Me.RaisePropertyChanged("Framework")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property OS() As String
            Get
                Return Me.osField
            End Get
            Set
                Me.osField = value
                Me.RaisePropertyChanged("OS")
            End Set
        End Property
        
        ''' <summary>
        ''' VersionNumber is kept as a string, so a value such as 1.10 is stored and compared as
        ''' text, not as a number.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property VersionNumber() As String
            Get
                Return Me.versionNumberField
            End Get
            Set
                Me.versionNumberField = value
                Me.RaisePropertyChanged("VersionNumber")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property InstallationID() As String
            Get
                Return Me.installationIDField
            End Get
            Set
                Me.installationIDField = value
                ' The deserializer also goes through these setters, so reading a message raises
                ' one notification for each element present.
                Me.RaisePropertyChanged("InstallationID")
            End Set
        End Property
        
        ''' <summary>
        ''' When no handler is attached, RaiseEvent does nothing, so a setter never fails for want
        ''' of listeners.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each notification passes Me as the sender, and derived types can call this to report
        ''' changes to their own properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
