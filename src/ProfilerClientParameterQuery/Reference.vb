' Defines the XML-serializable data types used by the parameter query service: the request and the
' client class and client parameter entries found in its response. The request sends CustomerID
' and InstallationID as child elements in a fixed order, while the two entry types carry their
' data as XML attributes plus optional text content. Every property is a string, and each setter
' raises PropertyChanged with the property's name after storing the value. Conversion to numbers
' or dates is left to the consumer, as GetAllParameters does for dayCount and lastTimestamp.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace ProfilerClientParameterQuery

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="https://service.example/asset/Asset-files/integration/profilerclientparameterquery/1"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ProfilerClientParameterQueryRequestType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Serialized as the first child element (Order 0) of the request.
        ''' </summary>
        Private customerIDField As String

        ''' <summary>
        ''' Serialized as the second child element (Order 1) after CustomerID.
        ''' </summary>
        Private installationIDField As String

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
                ' Raised after the field is stored, so handlers read the new value; it fires even
                ' when the value is unchanged.
                Me.RaisePropertyChanged("CustomerID")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property InstallationID() As String
            Get
                Return Me.installationIDField
            End Get
            Set
                Me.installationIDField = value
                Me.RaisePropertyChanged("InstallationID")
            End Set
        End Property

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent with no subscribers does nothing, so setting a property without handlers
            ' is harmless.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="https://service.example/asset/Asset-files/integration/co/profiler/1"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ProfilerClientClassType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backs the "class" attribute; the property name is bracketed because Class is a VB
        ''' keyword.
        ''' </summary>
        Private classField As String

        ''' <summary>
        ''' Kept as text; GetAllParameters replaces a blank value with a placeholder and converts
        ''' anything else to Date.
        ''' </summary>
        Private lastTimestampField As String

        ''' <summary>
        ''' Holds the element's text content (XmlText), which GetAllParameters does not read.
        ''' </summary>
        Private valueField As String

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property [class]() As String
            Get
                Return Me.classField
            End Get
            Set
                Me.classField = value
                Me.RaisePropertyChanged("class")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property lastTimestamp() As String
            Get
                Return Me.lastTimestampField
            End Get
            Set
                Me.lastTimestampField = value
                Me.RaisePropertyChanged("lastTimestamp")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
                Me.RaisePropertyChanged("Value")
            End Set
        End Property

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="https://service.example/asset/Asset-files/integration/co/profiler/1"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ProfilerClientParameterType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backs the strId attribute, copied into ConfigurationReaderClass.StrID.
        ''' </summary>
        Private strIdField As String

        Private p1Field As String

        Private p2Field As String

        Private p3Field As String

        ''' <summary>
        ''' A string on the wire; GetAllParameters converts it only when IsNumeric accepts it.
        ''' </summary>
        Private dayCountField As String

        ''' <summary>
        ''' Backs the id attribute, copied into ConfigurationReaderClass.ID.
        ''' </summary>
        Private idField As String

        ''' <summary>
        ''' Holds the element's text content, which GetAllParameters does not copy.
        ''' </summary>
        Private valueField As String

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property strId() As String
            Get
                Return Me.strIdField
            End Get
            Set
                Me.strIdField = value
                Me.RaisePropertyChanged("strId")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property p1() As String
            Get
                Return Me.p1Field
            End Get
            Set
                Me.p1Field = value
                Me.RaisePropertyChanged("p1")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property p2() As String
            Get
                Return Me.p2Field
            End Get
            Set
                Me.p2Field = value
                Me.RaisePropertyChanged("p2")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property p3() As String
            Get
                Return Me.p3Field
            End Get
            Set
                Me.p3Field = value
                Me.RaisePropertyChanged("p3")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dayCount() As String
            Get
                Return Me.dayCountField
            End Get
            Set
                Me.dayCountField = value
                ' The event name matches the property's own casing, "dayCount", so handlers must
                ' compare names case-sensitively.
                Me.RaisePropertyChanged("dayCount")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                ' Raised as lowercase "id", matching the property name rather than the field name.
                Me.RaisePropertyChanged("id")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
                Me.RaisePropertyChanged("Value")
            End Set
        End Property

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Each generated type has its own copy of this helper, so events are raised per
            ' instance and type.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
