' Declares the XML-serializable classes that the article service proxy reads and writes.
' XmlSerializer maps each class to a type in the namespace given by XmlTypeAttribute, and each
' property to an unqualified child element in the position its Order gives.
Option Strict On
Option Explicit On

' Data types of the article service reference (zartikel11) that its generated Reference.vb uses.
Namespace GalsaRio.Artikel

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions")>
    Public Class ZSOA_ARTIKEL
        ''' <summary>
        ''' Order 0 to 3 fixes the element sequence MATNR, MAKTX_1, MAKTX_2, MEINS; Unqualified
        ''' writes these child elements without a namespace prefix.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>
        Public Property MATNR As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>
        Public Property MAKTX_1 As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>
        Public Property MAKTX_2 As String
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>
        Public Property MEINS As String
    End Class

    ''' <summary>
    ''' Declares no members, so it serializes as an element with no content, and child elements
    ''' received inside it are not kept.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions")>
    Public Class ZSOA_DOKUMENTE
    End Class

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions")>
    Public Class ZSOA_AME
    End Class

    ''' <summary>
    ''' TypeName gives the XML type a dotted name that a VB class name cannot hold.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", TypeName:="ZSOA_ARTIKEL.RfcException")>
    Public Class ZSOA_ARTIKELRfcException
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>
        Public Property Name As ZSOA_ARTIKELRfcExceptions
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>
        Public Property Text As String
    End Class
End Namespace
