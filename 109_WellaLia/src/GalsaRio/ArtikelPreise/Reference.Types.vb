' Declares the request and response of the price call. ZSOA_ARTIKEL_PREISERequest carries the
' ZSOA_ARTIKEL_PREISE body, an article array plus three strings. ZSOA_ARTIKEL_PREISEResponse1
' carries the response body, which holds an array of price entries. The outer classes are WCF
' message contracts; the inner ones are serialized by XmlSerializer.
Option Strict On
Option Explicit On

' Request and response types of the price service reference (zartikelpreise11) that its contract uses.
Namespace GalsaRio.ArtikelPreise

    ''' <summary>
    ''' AnonymousType means the type has no schema name of its own; it is defined inline as the type
    ''' of its element.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="urn:sap-com:document:sap:rfc:functions")>
    Public Class ZSOA_ARTIKEL_PREISE
        ''' <summary>
        ''' XmlArray with XmlArrayItem writes the array as one IVT_ARTIKEL element holding one item
        ''' element per entry; IsNullable False leaves Nothing entries out instead of writing them
        ''' as nil.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0),
         System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)>
        Public Property IVT_ARTIKEL As ZSOA_ARTIKEL_MENGE()
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>
        Public Property IV_VAR1 As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>
        Public Property IV_VAR2 As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>
        Public Property IV_VAR3 As String
    End Class

    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="urn:sap-com:document:sap:rfc:functions")>
    Public Class ZSOA_ARTIKEL_PREISEResponse
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0),
         System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)>
        Public Property EVT_ARTIKEL_PREISE As ZSOA_ARTIKEL_PREIS()
    End Class

    ''' <summary>
    ''' IsWrapped False puts the body member straight into the SOAP body, with no wrapper element
    ''' around it.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class ZSOA_ARTIKEL_PREISERequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", Order:=0)>
        Public ZSOA_ARTIKEL_PREISE As ZSOA_ARTIKEL_PREISE
    End Class

    ''' <summary>
    ''' The 1 suffix keeps it apart from the body class ZSOA_ARTIKEL_PREISEResponse, whose name it
    ''' cannot reuse.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>
    Public Class ZSOA_ARTIKEL_PREISEResponse1
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", Order:=0)>
        Public ZSOA_ARTIKEL_PREISEResponse As ZSOA_ARTIKEL_PREISEResponse
    End Class
End Namespace
