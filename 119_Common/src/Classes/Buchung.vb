' A single booking with amount, outstanding balance, dunning level, notes, numbers, document and
' due dates, kind and related project. It can be turned into an XElement. A Shared comparer orders
' bookings by due date, newest first, for use with List.Sort. Buchungen holds these objects, sums
' them and serializes them.
Imports System.Xml

Namespace Classes

	Public Class Buchung
		''' <summary>
		''' Defaults used by the parameterless constructor; Projekt stays Nothing, and the two Date
		''' fields keep the default Date value.
		''' </summary>
		Private MyBetrag As Double = 0.0
		Private MyAusstand As Double = 0.0
		Private MyMahnstufe As Integer = 0
		Private MyNotizen As String = ""
		Private MyBuchungsNr As String = ""
		Private MyPrj As Projekt
		Private MyRechNr As String = ""
		Private MyBelegdatum As Date
		Private MyFaelligkeit As Date
		Private MyArt As eBuchungsart
		Public Property Betrag() As Double
			Get
				Return MyBetrag
			End Get
			Set(ByVal value As Double)
				MyBetrag = value
			End Set
		End Property
		Public Property Ausstand() As Double
			Get
				Return MyAusstand
			End Get
			Set(ByVal value As Double)
				MyAusstand = value
			End Set
		End Property
		Public Property Mahnstufe() As Integer
			Get
				Return MyMahnstufe
			End Get
			Set(ByVal value As Integer)
				MyMahnstufe = value
			End Set
		End Property
		Public Property Notizen() As String
			Get
				Return MyNotizen
			End Get
			Set(ByVal value As String)
				MyNotizen = value
			End Set
		End Property
		Public Property BuchungsNr() As String
			Get
				Return MyBuchungsNr
			End Get
			Set(ByVal value As String)
				MyBuchungsNr = value
			End Set
		End Property
		Public Property Projekt() As Projekt
			Get
				Return MyPrj
			End Get
			Set(ByVal value As Projekt)
				MyPrj = value
			End Set
		End Property
		Public Property RechnungsNummer() As String
			Get
				Return MyRechNr
			End Get
			Set(ByVal value As String)
				MyRechNr = value
			End Set
		End Property
		Public Property Belegdatum() As Date
			Get
				Return MyBelegdatum
			End Get
			Set(ByVal value As Date)
				MyBelegdatum = value
			End Set
		End Property
		Public Property Faelligkeitsdatum() As Date
			Get
				Return MyFaelligkeit
			End Get
			Set(ByVal value As Date)
				MyFaelligkeit = value
			End Set
		End Property
		Public Property Buchungsart() As eBuchungsart
			Get
				Return MyArt
			End Get
			Set(ByVal value As eBuchungsart)
				MyArt = value
			End Set
		End Property
		''' <summary>
		''' Assigns everything through the property setters; note that the notes and booking number
		''' come last in the parameter list, after the kind.
		''' </summary>
		Sub New(ByVal pBetrag As Double, ByVal pAusstand As Double, ByVal pMahnstufe As Integer, ByVal pProjekt As Projekt,
		 ByVal pRechNr As String, ByVal pBelegdatum As Date, ByVal pFaelligkeit As Date, ByVal pArt As eBuchungsart,
		 ByVal pNotizen As String, ByVal pBuchungsNr As String)
			Betrag = pBetrag
			Ausstand = pAusstand
			Mahnstufe = pMahnstufe
			Projekt = pProjekt
			RechnungsNummer = pRechNr
			Belegdatum = pBelegdatum
			Faelligkeitsdatum = pFaelligkeit
			Buchungsart = pArt
			Notizen = pNotizen
			BuchungsNr = pBuchungsNr
		End Sub
		Sub New()


		End Sub

		''' <summary>
		''' The implicit values are Mahnung = 0 and Gewährleistung = 1; ToXElem writes the integer,
		''' so reordering members changes the serialized data.
		''' </summary>
		Public Enum eBuchungsart
			Mahnung
			Gewährleistung
		End Enum

		''' <summary>
		''' Negating CompareTo reverses the order: if item1 is due later, CompareTo returns 1, which
		''' becomes -1, so item1 sorts first; equal due dates give 0.
		''' </summary>
		Public Shared Function SortOPDataByFälligkeit(ByVal item1 As Buchung, ByVal item2 As Buchung) As Integer
			Return 0 - item1.Faelligkeitsdatum.CompareTo(item2.Faelligkeitsdatum)
		End Function

		''' <summary>
		''' XmlConvert writes numbers and dates culture-invariantly, and the Unspecified mode adds
		''' no time zone offset, so the text does not depend on the thread culture. Child elements
		''' come in this fixed order, with the project nested last. Projekt must be set, because its
		''' ToXElem is called directly.
		''' </summary>
		Public Function ToXElem(ByVal Optional pstrElemName As String = "Buchung") As XElement
			Dim Buchung As New XElement(pstrElemName)
			Dim valstr As String
			valstr = XmlConvert.ToString(Ausstand)
			Buchung.Add(New XElement("Ausstand", valstr))
			valstr = XmlConvert.ToString(Belegdatum, XmlDateTimeSerializationMode.Unspecified)
			Buchung.Add(New XElement("Belegdatum", valstr))
			valstr = XmlConvert.ToString(Betrag)
			Buchung.Add(New XElement("Betrag", valstr))
			valstr = XmlConvert.ToString(CInt(Buchungsart))
			Buchung.Add(New XElement("Buchungsart", valstr))
			valstr = XmlConvert.ToString(Faelligkeitsdatum, XmlDateTimeSerializationMode.Unspecified)
			Buchung.Add(New XElement("Faelligkeitsdatum", valstr))
			valstr = XmlConvert.ToString(Mahnstufe)
			Buchung.Add(New XElement("Mahnstufe", valstr))
			valstr = Notizen
			Buchung.Add(New XElement("Notizen", valstr))

			valstr = BuchungsNr
			Buchung.Add(New XElement("BuchungsNr", valstr))
			valstr = RechnungsNummer
			Buchung.Add(New XElement("RechnungsNummer", valstr))
			Buchung.Add(Projekt.ToXElem("Projekt"))
			Return Buchung
		End Function
	End Class

End Namespace
