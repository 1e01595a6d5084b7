' Defines a client for one remote operation that takes four string inputs and returns an article
' record plus two arrays of items. A caller fills a ZSOA_ARTIKEL1 and passes it to
' zartikel11Client.ZSOA_ARTIKEL, which wraps it in a ZSOA_ARTIKELRequest message and sends it
' through the base channel's zartikel11 proxy. The reply arrives as ZSOA_ARTIKELResponse1, and its
' inner ZSOA_ARTIKELResponse is handed back. The async variant sends the same message but returns
' the outer reply message. Every data property raises PropertyChanged when it is set.
Option Strict On
Option Explicit On


Namespace GalsaRio.Artikel

    ''' <summary>
    ''' Input structure of the operation. AnonymousType means it has no named schema type, so its
    ''' XML element name comes from the member that holds it, ZSOA_ARTIKELRequest.ZSOA_ARTIKEL.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Class ZSOA_ARTIKEL1
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields start as Nothing, and XmlSerializer leaves out an element whose string
        ''' value is Nothing rather than sending it empty.
        ''' </summary>
        Private iV_MATNRField As String

        Private iV_VAR1Field As String

        Private iV_VAR2Field As String

        Private iV_VAR3Field As String

        ''' <summary>
        ''' The Order values 0 to 3 fix the element sequence on the wire. XmlSerializer requires
        ''' that if any member of a type has an Order, every serialized member has one, so a new
        ''' member needs an Order too.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property IV_MATNR() As String
            Get
                Return Me.iV_MATNRField
            End Get
            Set
                Me.iV_MATNRField = value
                ' The event fires on every assignment, even when the new value equals the old one,
                ' so handlers may see repeated notifications.
                Me.RaisePropertyChanged("IV_MATNR")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property IV_VAR1() As String
            Get
                Return Me.iV_VAR1Field
            End Get
            Set
                Me.iV_VAR1Field = value
                Me.RaisePropertyChanged("IV_VAR1")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property IV_VAR2() As String
            Get
                Return Me.iV_VAR2Field
            End Get
            Set
                Me.iV_VAR2Field = value
                Me.RaisePropertyChanged("IV_VAR2")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property IV_VAR3() As String
            Get
                Return Me.iV_VAR3Field
            End Get
            Set
                Me.iV_VAR3Field = value
                Me.RaisePropertyChanged("IV_VAR3")
            End Set
        End Property

        ''' <summary>
        ''' Listeners such as data bindings subscribe here. With no subscribers, RaiseEvent does
        ''' nothing.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The name passed must match the property's name exactly, so renaming a property without
        ''' changing its string literal breaks the notifications bound to it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Output structure filled by XmlSerializer from the reply body. Its properties keep the same
    ''' Order and PropertyChanged rules as the input structure.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Class ZSOA_ARTIKELResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private eVS_ARTIKELField As ZSOA_ARTIKEL

        ''' <summary>
        ''' Both arrays are serialized as a container element holding one item child per entry, so
        ''' two documents give EVT_DOKUMENTE with two item children. IsNullable false means an entry
        ''' that is Nothing is not written as a nil element.
        ''' </summary>
        Private eVT_DOKUMENTEField() As ZSOA_DOKUMENTE

        Private eVT_MARMField() As ZSOA_AME

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property EVS_ARTIKEL() As ZSOA_ARTIKEL
            Get
                Return Me.eVS_ARTIKELField
            End Get
            Set
                Me.eVS_ARTIKELField = value
                Me.RaisePropertyChanged("EVS_ARTIKEL")
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1),  _
         System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
        Public Property EVT_DOKUMENTE() As ZSOA_DOKUMENTE()
            Get
                Return Me.eVT_DOKUMENTEField
            End Get
            Set
                Me.eVT_DOKUMENTEField = value
                Me.RaisePropertyChanged("EVT_DOKUMENTE")
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2),  _
         System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
        Public Property EVT_MARM() As ZSOA_AME()
            Get
                Return Me.eVT_MARMField
            End Get
            Set
                Me.eVT_MARMField = value
                Me.RaisePropertyChanged("EVT_MARM")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' With IsWrapped false, the body carries the ZSOA_ARTIKEL element directly, with no extra
    ''' element named after the operation around it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ZSOA_ARTIKELRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", Order:=0)>  _
        Public ZSOA_ARTIKEL As ZSOA_ARTIKEL1

        ''' <summary>
        ''' Leaves ZSOA_ARTIKEL as Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ZSOA_ARTIKEL As ZSOA_ARTIKEL1)
            MyBase.New
            Me.ZSOA_ARTIKEL = ZSOA_ARTIKEL
        End Sub
    End Class

    ''' <summary>
    ''' Reply message, also unwrapped, so the single body member is the first element in the reply
    ''' body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ZSOA_ARTIKELResponse1

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", Order:=0)>  _
        Public ZSOA_ARTIKELResponse As ZSOA_ARTIKELResponse

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ZSOA_ARTIKELResponse As ZSOA_ARTIKELResponse)
            MyBase.New
            Me.ZSOA_ARTIKELResponse = ZSOA_ARTIKELResponse
        End Sub
    End Class

    ''' <summary>
    ''' Proxy built on ClientBase, which creates the channel from configuration or from an explicit
    ''' binding and address.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class zartikel11Client
        Inherits System.ServiceModel.ClientBase(Of GalsaRio.Artikel.zartikel11)
        Implements GalsaRio.Artikel.zartikel11

        ''' <summary>
        ''' Uses the single endpoint configured for contract "GalsaRio.Artikel.zartikel11".
        ''' Construction fails when none or several are configured.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Picks the configured endpoint with this name, which lets several endpoints share the
        ''' contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Keeps the named endpoint's binding but sends to the given address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration file, because both binding and address come from code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Explicit interface implementation, hidden from IntelliSense by EditorBrowsable. This is
        ''' where the synchronous call reaches the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GalsaRio_Artikel_zartikel11_ZSOA_ARTIKEL(ByVal request As GalsaRio.Artikel.ZSOA_ARTIKELRequest) As GalsaRio.Artikel.ZSOA_ARTIKELResponse1 Implements GalsaRio.Artikel.zartikel11.ZSOA_ARTIKEL
            Return MyBase.Channel.ZSOA_ARTIKEL(request)
        End Function

        ''' <summary>
        ''' The interface method is implemented under a different name, so the wrapper reaches it by
        ''' casting Me to zartikel11. A declared fault from the service comes out of this call as a
        ''' FaultException of ZSOA_ARTIKELRfcException.
        ''' </summary>
        Public Function ZSOA_ARTIKEL(ByVal ZSOA_ARTIKEL1 As GalsaRio.Artikel.ZSOA_ARTIKEL1) As GalsaRio.Artikel.ZSOA_ARTIKELResponse
            Dim inValue As GalsaRio.Artikel.ZSOA_ARTIKELRequest = New GalsaRio.Artikel.ZSOA_ARTIKELRequest()
            inValue.ZSOA_ARTIKEL = ZSOA_ARTIKEL1
            ' The cast goes through the explicit implementation above, so every synchronous call
            ' takes the same channel path.
            Dim retVal As GalsaRio.Artikel.ZSOA_ARTIKELResponse1 = CType(Me,GalsaRio.Artikel.zartikel11).ZSOA_ARTIKEL(inValue)
            Return retVal.ZSOA_ARTIKELResponse
        End Function

        ''' <summary>
        ''' Async counterpart of the explicit implementation, forwarding the request message
        ''' unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GalsaRio_Artikel_zartikel11_ZSOA_ARTIKELAsync(ByVal request As GalsaRio.Artikel.ZSOA_ARTIKELRequest) As System.Threading.Tasks.Task(Of GalsaRio.Artikel.ZSOA_ARTIKELResponse1) Implements GalsaRio.Artikel.zartikel11.ZSOA_ARTIKELAsync
            Return MyBase.Channel.ZSOA_ARTIKELAsync(request)
        End Function

        ''' <summary>
        ''' Unlike the synchronous wrapper, this returns the Task of the outer message, so the
        ''' caller reads ZSOA_ARTIKELResponse from the result.
        ''' </summary>
        Public Function ZSOA_ARTIKELAsync(ByVal ZSOA_ARTIKEL As GalsaRio.Artikel.ZSOA_ARTIKEL1) As System.Threading.Tasks.Task(Of GalsaRio.Artikel.ZSOA_ARTIKELResponse1)
            Dim inValue As GalsaRio.Artikel.ZSOA_ARTIKELRequest = New GalsaRio.Artikel.ZSOA_ARTIKELRequest()
            inValue.ZSOA_ARTIKEL = ZSOA_ARTIKEL
            Return CType(Me,GalsaRio.Artikel.zartikel11).ZSOA_ARTIKELAsync(inValue)
        End Function
    End Class

    ''' <summary>
    ''' TypeName includes a dot to match the schema name. Each value is written as its member name
    ''' in the fault detail.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="ZSOA_ARTIKEL.RfcExceptions", [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Enum ZSOA_ARTIKELRfcExceptions

        MATNR_FAILED

        LOGON_FAILED
    End Enum

    ''' <summary>
    ''' ConfigurationName is the contract string that configured endpoints must name, and the
    ''' parameterless client constructor looks it up.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="GalsaRio.Artikel.zartikel11", [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Interface zartikel11

        ''' <summary>
        ''' XmlSerializerFormat makes messages and, through SupportFaults, fault details use
        ''' XmlSerializer rather than the data contract serializer. ReplyAction "*" accepts a reply
        ''' with any action.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="urn:sap-com:document:sap:rfc:functions:zartikel11:ZSOA_ARTIKELRequest", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(ZSOA_ARTIKELRfcException), Action:="urn:sap-com:document:sap:rfc:functions:zartikel11:ZSOA_ARTIKELRequest", Name:="ZSOA_ARTIKEL.Exception")>  _
        Function ZSOA_ARTIKEL(ByVal request As GalsaRio.Artikel.ZSOA_ARTIKELRequest) As GalsaRio.Artikel.ZSOA_ARTIKELResponse1

        ''' <summary>
        ''' WCF treats a Task-returning method named like a synchronous one plus Async as the same
        ''' operation. That is why both carry the same Action, and only the synchronous method
        ''' carries the fault contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sap-com:document:sap:rfc:functions:zartikel11:ZSOA_ARTIKELRequest", ReplyAction:="*")>  _
        Function ZSOA_ARTIKELAsync(ByVal request As GalsaRio.Artikel.ZSOA_ARTIKELRequest) As System.Threading.Tasks.Task(Of GalsaRio.Artikel.ZSOA_ARTIKELResponse1)
    End Interface
End Namespace
