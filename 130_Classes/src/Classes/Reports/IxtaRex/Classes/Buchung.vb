' Models one open booking for a project, either a dunning entry or a warranty entry, with amount,
' outstanding amount, dunning level, invoice number and dates, and fills itself from XML including
' a nested Projekt. Buchungen holds these objects and sums the outstanding amounts of the Mahnung
' entries. The shared comparer can order a list by due date.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Buchung
        Private MyBetrag As Double = 0
        Private MyAusstand As Double = 0
        Private MyMahnstufe As Integer = 0
        ''' <summary>
        ''' Stays Nothing after the parameterless constructor until FromXElem or a setter assigns
        ''' it.
        ''' </summary>
        Private MyPrj As Projekt
        Private MyRechNr As String = ""
        Private MyBelegdatum As Date
        Private MyFaelligkeit As Date
        Private MyArt As eBuchungsart

        ''' <summary>
        ''' Stored as its integer value in the XML, so FromXElem maps 0 to Mahnung and 1 to
        ''' Gewährleistung.
        ''' </summary>
        Public Enum eBuchungsart
            Mahnung = 0
            Gewährleistung = 1
        End Enum

        Public Property Betrag As Double
            Get
                Return MyBetrag
            End Get
            Set(ByVal value As Double)
                MyBetrag = value
            End Set
        End Property

        Public Property Ausstand As Double
            Get
                Return MyAusstand
            End Get
            Set(ByVal value As Double)
                MyAusstand = value
            End Set
        End Property
        Public Property Mahnstufe As Integer
            Get
                Return MyMahnstufe
            End Get
            Set(ByVal value As Integer)
                MyMahnstufe = value
            End Set
        End Property
        Public Property Projekt As Projekt
            Get
                Return MyPrj
            End Get
            Set(ByVal value As Projekt)
                MyPrj = value
            End Set
        End Property
        Public Property RechnungsNummer As String
            Get
                Return MyRechNr
            End Get
            Set(ByVal value As String)
                MyRechNr = value
            End Set
        End Property
        Public Property Belegdatum As Date
            Get
                Return MyBelegdatum
            End Get
            Set(ByVal value As Date)
                MyBelegdatum = value
            End Set
        End Property
        Public Property Faelligkeitsdatum As Date
            Get
                Return MyFaelligkeit
            End Get
            Set(ByVal value As Date)
                MyFaelligkeit = value
            End Set
        End Property
        Public Property Buchungsart As eBuchungsart
            Get
                Return MyArt
            End Get
            Set(ByVal value As eBuchungsart)
                MyArt = value
            End Set
        End Property

        Public Sub New(ByVal pBetrag As Double,
                       ByVal pAusstand As Double,
                       ByVal pMahnstufe As Integer,
                       ByVal pProjekt As Projekt,
                       ByVal pRechNr As String,
                       ByVal pBelegdatum As Date,
                       ByVal pFaelligkeit As Date,
                       ByVal pArt As eBuchungsart)
            Betrag = pBetrag
            Ausstand = pAusstand
            Mahnstufe = pMahnstufe
            Projekt = pProjekt
            RechnungsNummer = pRechNr
            Belegdatum = pBelegdatum
            Faelligkeitsdatum = pFaelligkeit
            Buchungsart = pArt
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Comparison for List.Sort that negates the date comparison, so later due dates come
        ''' first. An item due later than the other gives a negative value and sorts ahead of it,
        ''' and equal dates give 0.
        ''' </summary>
        Public Shared Function SortOPDataByFälligkeit(ByVal item1 As Buchung, ByVal item2 As Buchung) As Integer
            Return 0 - item1.Faelligkeitsdatum.CompareTo(item2.Faelligkeitsdatum)
        End Function

        ''' <summary>
        ''' XmlConvert parses the culture-independent XML formats, so a value like "12.5" reads the
        ''' same under any machine locale. Dates are taken with Unspecified kind, without time-zone
        ''' conversion, and the integer read for Buchungsart is converted to the enum implicitly.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            Ausstand = Xml.XmlConvert.ToDouble(pXElem.Element("Ausstand").Value)
            Belegdatum = Xml.XmlConvert.ToDateTime(pXElem.Element("Belegdatum").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            Betrag = Xml.XmlConvert.ToDouble(pXElem.Element("Betrag").Value)
            Buchungsart = Xml.XmlConvert.ToInt32(pXElem.Element("Buchungsart").Value)
            Faelligkeitsdatum = Xml.XmlConvert.ToDateTime(pXElem.Element("Faelligkeitsdatum").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            Mahnstufe = Xml.XmlConvert.ToInt32(pXElem.Element("Mahnstufe").Value)
            RechnungsNummer = pXElem.Element("RechnungsNummer").Value

            ' A fresh Projekt is created on every call and filled from the nested Projekt element,
            ' replacing any earlier reference.
            Projekt = New Projekt
            Projekt.FromXElem(pXElem.Element("Projekt"))
        End Sub

    End Class

End Namespace
