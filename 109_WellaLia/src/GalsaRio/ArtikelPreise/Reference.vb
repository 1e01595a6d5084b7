' Defines the XML shapes for a price function in the namespace
' urn:sap-com:document:sap:rfc:functions. ZSOA_ARTIKEL_MENGE is a request line, ZSOA_ARTIKEL_PREIS
' is a response price line, and ZSOA_ARTIKEL_PREISERfcException is a fault detail that nests an
' RfcExceptionMessage. XmlSerializer maps each class to its schema type through XmlTypeAttribute.
' It reads and writes the public properties as unqualified child elements, in the sequence set by
' their Order values. Each property wraps a field, and its setter stores the value and then raises
' PropertyChanged through the class's own RaisePropertyChanged, so listeners see every change,
' including those made while a document is read. No class validates or converts values: Decimal
' members default to 0, and String and object members default to Nothing.
Option Strict On
Option Explicit On


Namespace GalsaRio.ArtikelPreise
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", TypeName:="ZSOA_ARTIKEL_PREISE.RfcException")>  _
    Partial Public Class ZSOA_ARTIKEL_PREISERfcException
        Implements Global.System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Fault detail of the price call. The XML type name ZSOA_ARTIKEL_PREISE.RfcException is
        ''' mapped onto this class name.
        ''' </summary>
        Private nameField As ZSOA_ARTIKEL_PREISERfcExceptions
        
        ''' <summary>
        ''' Free text of the fault, which stays Nothing when the received XML has no Text element,
        ''' because the serializer never calls the setter for an absent element.
        ''' </summary>
        Private textField As String
        
        ''' <summary>
        ''' Nested message object, which is Nothing unless the fault XML carries a Message element,
        ''' so readers must check it before using ID or Number.
        ''' </summary>
        Private messageField As RfcExceptionMessage
        
        ''' <summary>
        ''' Order fixes the element sequence in the XML. It has to follow the service schema, so
        ''' renumbering changes what is written and what can be read back.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property Name() As ZSOA_ARTIKEL_PREISERfcExceptions
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                ' The event is raised on every assignment, even when the value is unchanged, and
                ' also when XmlSerializer sets the property during deserialization.
                Me.RaisePropertyChanged("Name")
            End Set
        End Property
        
        ''' <summary>
        ''' Text is written second, and a Nothing value leaves the element out on serialization
        ''' rather than writing an empty one.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                ' Storing before raising lets handlers read the new value back through the
                ' property.
                Me.textField = value
                Me.RaisePropertyChanged("Text")
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 places Message after Name and Text, and its content is the RfcExceptionMessage
        ''' elements nested inside it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property Message() As RfcExceptionMessage
            Get
                ' Returns the stored reference, so changing ID or Number on the returned object
                ' alters this fault's message directly, and the events fire on that object, not on
                ' this one.
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
                Me.RaisePropertyChanged("Message")
            End Set
        End Property
        
        ''' <summary>
        ''' Each instance keeps its own handler list, so subscribing to one fault object does not
        ''' observe another.
        ''' </summary>
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters work without
        ''' subscribers.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new PropertyChangedEventArgs is built per call, and the name passed in must match
            ' the property name exactly or binding listeners ignore the notification.
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions", TypeName:="RfcException.Message")>  _
    Partial Public Class RfcExceptionMessage
        Implements Global.System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Message part of the fault, mapped from the XML type name RfcException.Message.
        ''' </summary>
        Private idField As String
        
        ''' <summary>
        ''' Number is kept as a string, so leading zeros in the XML text survive a round trip
        ''' unchanged.
        ''' </summary>
        Private numberField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                ' Nothing ties this literal to the property, so it must be changed by hand if the
                ' property is renamed.
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property Number() As String
            Get
                Return Me.numberField
            End Get
            Set
                Me.numberField = value
                Me.RaisePropertyChanged("Number")
            End Set
        End Property
        
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The handlers run synchronously, on the thread that performs the assignment, before
            ' the setter returns.
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Partial Public Class ZSOA_ARTIKEL_PREIS
        Implements Global.System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One price line of the response. WellaLia reads MATNR, WKMENGE, VRKME, SNETWR and GNETWR
        ''' from it.
        ''' </summary>
        Private mATNRField As String
        
        ''' <summary>
        ''' Quantities and amounts are Decimal here and become Double in ArtikelPreis.
        ''' </summary>
        Private wKMENGEField As Decimal
        
        ''' <summary>
        ''' Sales unit as text, which unlike the Decimal members is Nothing when the element is
        ''' missing.
        ''' </summary>
        Private vRKMEField As String
        
        ''' <summary>
        ''' Held as raw text and never inspected here: an empty element gives an empty string, and
        ''' an absent one leaves Nothing.
        ''' </summary>
        Private fEHLERField As String
        
        ''' <summary>
        ''' Decimal keeps the amount exactly as written in the XML, while a later conversion to
        ''' Double can lose digits beyond about fifteen significant ones.
        ''' </summary>
        Private gNETWRField As Decimal
        
        Private sNETWRField As Decimal
        
        ''' <summary>
        ''' In element order KONWA sits between SNETWR and KPEIN, so its Order value 6 has to stay
        ''' between theirs.
        ''' </summary>
        Private kONWAField As String
        
        ''' <summary>
        ''' A missing KPEIN element leaves this at 0, which cannot be told apart from an explicit 0
        ''' in the response.
        ''' </summary>
        Private kPEINField As Decimal
        
        Private kMEINField As String
        
        ''' <summary>
        ''' WellaLia compares this value with the request number after leading zeros are removed.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property MATNR() As String
            Get
                Return Me.mATNRField
            End Get
            Set
                ' Stored exactly as received, leading zeros included, because this class does no
                ' trimming.
                Me.mATNRField = value
                Me.RaisePropertyChanged("MATNR")
            End Set
        End Property
        
        ''' <summary>
        ''' The value is parsed as xs:decimal with a dot separator, whatever the current culture, so
        ''' 12.500 reads as 12.500 with its scale kept, and text such as 1,5 makes deserialization
        ''' throw.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property WKMENGE() As Decimal
            Get
                Return Me.wKMENGEField
            End Get
            Set
                Me.wKMENGEField = value
                Me.RaisePropertyChanged("WKMENGE")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property VRKME() As String
            Get
                Return Me.vRKMEField
            End Get
            Set
                Me.vRKMEField = value
                Me.RaisePropertyChanged("VRKME")
            End Set
        End Property
        
        ''' <summary>
        ''' Order 3 places FEHLER between VRKME and GNETWR in the price element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property FEHLER() As String
            Get
                Return Me.fEHLERField
            End Get
            Set
                Me.fEHLERField = value
                Me.RaisePropertyChanged("FEHLER")
            End Set
        End Property
        
        ''' <summary>
        ''' Mapped to ArtikelPreis.GesamtNettoEK.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property GNETWR() As Decimal
            Get
                Return Me.gNETWRField
            End Get
            Set
                Me.gNETWRField = value
                Me.RaisePropertyChanged("GNETWR")
            End Set
        End Property
        
        ''' <summary>
        ''' Mapped to ArtikelPreis.NettoEK.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property SNETWR() As Decimal
            Get
                Return Me.sNETWRField
            End Get
            Set
                Me.sNETWRField = value
                Me.RaisePropertyChanged("SNETWR")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property KONWA() As String
            Get
                Return Me.kONWAField
            End Get
            Set
                Me.kONWAField = value
                Me.RaisePropertyChanged("KONWA")
            End Set
        End Property
        
        ''' <summary>
        ''' KPEIN is a Decimal like the amounts, so it uses the same culture-independent parsing and
        ''' defaults to 0.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=7)>  _
        Public Property KPEIN() As Decimal
            Get
                Return Me.kPEINField
            End Get
            Set
                Me.kPEINField = value
                Me.RaisePropertyChanged("KPEIN")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=8)>  _
        Public Property KMEIN() As String
            Get
                Return Me.kMEINField
            End Get
            Set
                Me.kMEINField = value
                Me.RaisePropertyChanged("KMEIN")
            End Set
        End Property
        
        ''' <summary>
        ''' Nine properties raise this event, so deserializing a price line that carries every
        ''' element fires nine notifications, and fewer fire when elements are missing.
        ''' </summary>
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Partial Public Class ZSOA_ARTIKEL_MENGE
        Implements Global.System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One request line, filled from ArtikelMenge: MATNR from Artikelnummer, VRKME from
        ''' Mengeneinheit, WKMENGE from CDec(Auftragsmenge).
        ''' </summary>
        Private mATNRField As String
        
        ''' <summary>
        ''' Written as xs:decimal text with a dot separator whatever the current culture, so a
        ''' quantity of 2.5 is sent as 2.5 even where a comma is the local separator.
        ''' </summary>
        Private wKMENGEField As Decimal
        
        ''' <summary>
        ''' A Nothing unit is left out of the request element rather than sent empty.
        ''' </summary>
        Private vRKMEField As String
        
        ''' <summary>
        ''' Orders 0 to 2 write MATNR, WKMENGE and VRKME in that sequence.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property MATNR() As String
            Get
                Return Me.mATNRField
            End Get
            Set
                Me.mATNRField = value
                ' Filling a request line raises one notification per assigned property, even
                ' before the line is serialized.
                Me.RaisePropertyChanged("MATNR")
            End Set
        End Property
        
        ''' <summary>
        ''' As a Decimal the quantity can never be Nothing, so an unset quantity is always written
        ''' as 0.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property WKMENGE() As Decimal
            Get
                Return Me.wKMENGEField
            End Get
            Set
                Me.wKMENGEField = value
                Me.RaisePropertyChanged("WKMENGE")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property VRKME() As String
            Get
                Return Me.vRKMEField
            End Get
            Set
                Me.vRKMEField = value
                Me.RaisePropertyChanged("VRKME")
            End Set
        End Property
        
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Notifications follow the order of assignment, not the XML element order, so setting
            ' VRKME before MATNR raises VRKME first.
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
