' Declares the WCF client contract for one SOAP operation in the SAP RFC functions namespace, plus
' the enum of its named RFC exceptions. A caller sends a ZSOA_ARTIKEL_PREISERequest and gets a
' ZSOA_ARTIKEL_PREISEResponse1, either blocking or as a Task, and both forms use the same Action.
Option Strict On
Option Explicit On


Namespace GalsaRio.ArtikelPreise

    ''' <summary>
    ''' XmlSerializer writes each member as its own name, so MATNR_FAILED goes on the wire as the
    ''' text MATNR_FAILED, and renaming a member changes what it matches.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="ZSOA_ARTIKEL_PREISE.RfcExceptions", [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Enum ZSOA_ARTIKEL_PREISERfcExceptions

        MATNR_FAILED

        LOGON_FAILED
    End Enum

    ''' <summary>
    ''' ConfigurationName must match the contract name in the endpoint configuration, or the client
    ''' will not find its settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="GalsaRio.ArtikelPreise.zartikelpreise11", [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Interface zartikelpreise11

        ''' <summary>
        ''' SupportFaults lets XmlSerializer read fault details into
        ''' ZSOA_ARTIKEL_PREISERfcException, and ReplyAction "*" accepts a reply with any action.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="urn:sap-com:document:sap:rfc:functions:zartikelpreise11:ZSOA_ARTIKEL_PREISERequest", ReplyAction:="*"),  _
         System.ServiceModel.FaultContractAttribute(GetType(ZSOA_ARTIKEL_PREISERfcException), Action:="urn:sap-com:document:sap:rfc:functions:zartikelpreise11:ZSOA_ARTIKEL_PREISERequest"& _ 
            "", Name:="ZSOA_ARTIKEL_PREISE.Exception")>  _
        Function ZSOA_ARTIKEL_PREISE(ByVal request As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISERequest) As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISEResponse1

        ''' <summary>
        ''' Shares its Action with ZSOA_ARTIKEL_PREISE, so both methods map to one service
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:sap-com:document:sap:rfc:functions:zartikelpreise11:ZSOA_ARTIKEL_PREISERequest", ReplyAction:="*")>  _
        Function ZSOA_ARTIKEL_PREISEAsync(ByVal request As GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISERequest) As System.Threading.Tasks.Task(Of GalsaRio.ArtikelPreise.ZSOA_ARTIKEL_PREISEResponse1)
    End Interface
End Namespace
