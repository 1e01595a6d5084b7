' Represents one calendar entry with start, end, title, note, an all-day flag, grouping fields and
' an image path, loaded from XML by FromXElem. The = and <> operators define equality by value on
' StartZeit, EndeZeit, Bezeichnung and Notiz only. Termine uses that equality to skip duplicates
' and stores its own copy of each entry, made with Copy.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes
    Public Class Termin

        Private _IsAllDayEvent As Boolean
        Public Property IsAllDayEvent() As Boolean
            Get
                Return _IsAllDayEvent
            End Get
            Set(ByVal value As Boolean)
                _IsAllDayEvent = value
            End Set
        End Property

        Private _StartZeit As Date
        Public Property StartZeit() As Date
            Get
                Return _StartZeit
            End Get
            Set(ByVal value As Date)
                _StartZeit = value
            End Set
        End Property

        Private _EndeZeit As Date
        Public Property EndeZeit() As Date
            Get
                Return _EndeZeit
            End Get
            Set(ByVal value As Date)
                _EndeZeit = value
            End Set
        End Property

        Private _Bezeichnung As String = ""
        Public Property Bezeichnung() As String
            Get
                Bezeichnung = _Bezeichnung
            End Get
            Set(ByVal value As String)
                _Bezeichnung = value
            End Set
        End Property

        Private _Notiz As String = ""
        Public Property Notiz() As String
            Get
                Notiz = _Notiz
            End Get
            Set(ByVal value As String)
                _Notiz = value
            End Set
        End Property

        Private _GroupName As String = ""
        Public Property GroupName() As String
            Get
                Return _GroupName
            End Get
            Set(ByVal Value As String)
                _GroupName = Value
            End Set
        End Property

        Private _GroupIdentifier As String = ""
        Public Property GroupIdentifier() As String
            Get
                Return _GroupIdentifier
            End Get
            Set(ByVal Value As String)
                _GroupIdentifier = Value
            End Set
        End Property

        Private _BildPfad As String = ""
        Public Property Bildpfad() As String
            Get
                Return _BildPfad
            End Get
            Set(ByVal Value As String)
                _BildPfad = Value
            End Set
        End Property


        Public Sub New()
        End Sub

        Public Sub New(ByVal pStartzeit As Date, ByVal pEndezeit As Date, ByVal pBezeichnung As String, ByVal pNotiz As String)
            StartZeit = pStartzeit
            EndeZeit = pEndezeit
            Bezeichnung = pBezeichnung
            Notiz = pNotiz
        End Sub

        ''' <summary>
        ''' Defined as the negation of =, so the two operators always agree.
        ''' </summary>
        Public Shared Operator <>(ByVal pTermin1 As Termin, ByVal pTermin2 As Termin) As Boolean
            Return Not (pTermin1 = pTermin2)
        End Operator

        ''' <summary>
        ''' Two Nothing references are equal, and exactly one Nothing makes the pair unequal.
        ''' Otherwise StartZeit, EndeZeit, Bezeichnung and Notiz must match exactly, with strings
        ''' compared ordinally and case-sensitively. IsAllDayEvent, the group fields and Bildpfad
        ''' are ignored, so entries that differ only there count as equal. Because = is overloaded,
        ''' null checks must use IsNothing, as here; writing pTermin1 = Nothing would call this
        ''' operator again.
        ''' </summary>
        Public Shared Operator =(ByVal pTermin1 As Termin, ByVal pTermin2 As Termin) As Boolean
            If IsNothing(pTermin1) And IsNothing(pTermin2) Then Return True
            If IsNothing(pTermin1) Then Return False
            If IsNothing(pTermin2) Then Return False

            If pTermin1.StartZeit <> pTermin2.StartZeit Then Return False
            If pTermin1.EndeZeit <> pTermin2.EndeZeit Then Return False
            If Not String.Equals(pTermin1.Bezeichnung, pTermin2.Bezeichnung) Then Return False
            If Not String.Equals(pTermin1.Notiz, pTermin2.Notiz) Then Return False
            Return True
        End Operator

        ''' <summary>
        ''' Copies the four compared fields plus IsAllDayEvent from pSource. GroupName,
        ''' GroupIdentifier and Bildpfad are not copied and keep this object's values. pSource must
        ''' not be Nothing.
        ''' </summary>
        Public Sub Copy(ByVal pSource As Termin)
            _StartZeit = pSource._StartZeit
            _EndeZeit = pSource._EndeZeit
            _Bezeichnung = pSource._Bezeichnung
            _Notiz = pSource._Notiz
            _IsAllDayEvent = pSource.IsAllDayEvent
        End Sub


        ''' <summary>
        ''' Reads each field from a child element of the same name, so every child must exist. The
        ''' dates and the boolean must be in XML schema format, and the dates are read with
        ''' XmlDateTimeSerializationMode.Unspecified.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            Bezeichnung = pXElem.Element("Bezeichnung").Value
            Bildpfad = pXElem.Element("Bildpfad").Value
            EndeZeit = Xml.XmlConvert.ToDateTime(pXElem.Element("EndeZeit").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            GroupIdentifier = pXElem.Element("GroupIdentifier").Value
            GroupName = pXElem.Element("GroupName").Value
            IsAllDayEvent = Xml.XmlConvert.ToBoolean(pXElem.Element("IsAllDayEvent").Value)
            Notiz = pXElem.Element("Notiz").Value
            StartZeit = Xml.XmlConvert.ToDateTime(pXElem.Element("StartZeit").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
        End Sub
    End Class
End Namespace
