' Holds one project or repair record with its reminder kind, optional date, customer, order data
' and maintenance settings, and writes it out as an XML element. Read-only properties derive
' display values from stored fields: Kennzeichen drives Reparatur and KennzeichenBezeichnung,
' Erinnerungsart together with WartungsProjekt drives WartungsArt and its label, and
' WartungsIntervall drives its own label. Two shared comparison functions order records, either by
' project number alone or by maintenance number, flag and date. ToXElem emits every field as a
' child element and finally nests the customer's element.
Namespace Classes
Public Class Projekt
    Public Enum PrjKennzeichen As Integer
        Projekt
        Reparatur
    End Enum

    Public Enum ePrjErinnerungsart As Integer
        Keine
        Wiedervorlage
        Zuschlag
        Abgabe
        Auftragsbeginn
        Auftragsende
        Archiv
        Wartung
    End Enum
    Public Enum eWartungsArt As Integer
        Keine
        WartungsProjekt
        WartungsAuftrag
    End Enum

#Region " Properties "
    Private MyArt As ePrjErinnerungsart
    Public Property Erinnerungsart As ePrjErinnerungsart
        Get
            Return MyArt
        End Get
        Set(value As ePrjErinnerungsart)
            MyArt = value
        End Set
    End Property
    ''' <summary>
    ''' Maps a raw integer onto the reminder kind and falls back to Keine for any number outside the
    ''' enum. For example, 7 gives Wartung, while 8 or -1 give Keine. Resetting first means an
    ''' earlier value never survives an undefined input.
    ''' </summary>
    Public Sub SetErinnerungsart(pintErinnerungsart As Integer)
        MyArt = ePrjErinnerungsart.Keine
        ' Assigning the Integer straight to the enum field relies on implicit narrowing, so this
        ' only compiles with Option Strict Off.
        If [Enum].IsDefined(GetType(ePrjErinnerungsart), pintErinnerungsart) Then MyArt = pintErinnerungsart
    End Sub

    ''' <summary>
    ''' Nothing means the record has no date; ToXElem then writes an empty Datum element, and
    ''' CompareByWartungPrjNr cannot order such a record by date.
    ''' </summary>
    Private MyDatum As Date?
    Public Property Datum As Date?
        Get
            Return MyDatum
        End Get
        Set(value As Date?)
            MyDatum = value
        End Set
    End Property

    Private MyKZ As PrjKennzeichen
    Public Property Kennzeichen As PrjKennzeichen
        Get
            Return MyKZ
        End Get
        Set(value As PrjKennzeichen)
            MyKZ = value
        End Set
    End Property
    ''' <summary>
    ''' Only Projekt counts as not a repair. Reparatur, and also any integer cast into the enum
    ''' outside its two members, yields True.
    ''' </summary>
    Public ReadOnly Property Reparatur As Boolean
        Get
            Dim blnWert As Boolean
            Select Case MyKZ
                Case PrjKennzeichen.Projekt
                    blnWert = False
                Case Else
                    blnWert = True
            End Select
            Return blnWert
        End Get
    End Property
    ''' <summary>
    ''' Same split as Reparatur: "Prj" for Projekt and "Rep" for everything else.
    ''' </summary>
    Public ReadOnly Property KennzeichenBezeichnung As String
        Get
            Dim strWert As String
            Select Case MyKZ
                Case PrjKennzeichen.Projekt
                    strWert = "Prj"
                Case Else
                    strWert = "Rep"
            End Select
            Return strWert
        End Get
    End Property

    ''' <summary>
    ''' String fields initialised to "" give empty element text in ToXElem. Those without an
    ''' initializer start as Nothing, and XElement then gets no content.
    ''' </summary>
    Private MyNr As String = ""
    Public Property PrjNr As String
        Get
            Return MyNr
        End Get
        Set(value As String)
            MyNr = value
        End Set
    End Property

    Private MySuchbegriff As String = ""
    Public Property PrjSuchbegriff As String
        Get
            Return MySuchbegriff
        End Get
        Set(value As String)
            MySuchbegriff = value
        End Set
    End Property

    Private MyBez As String = ""
    Public Property PrjBezeichnung As String
        Get
            Return MyBez
        End Get
        Set(value As String)
            MyBez = value
        End Set
    End Property

    ''' <summary>
    ''' Neither constructor sets Bearbeiter, and ToXElem does not write it.
    ''' </summary>
    Private MyBearb As String
    Public Property Bearbeiter As String
        Get
            Return MyBearb
        End Get
        Set(value As String)
            MyBearb = value
        End Set
    End Property

    Private MySachbearb As String = ""
    Public Property PrjSachbearbeiter As String
        Get
            Return MySachbearb
        End Get
        Set(value As String)
            MySachbearb = value
        End Set
    End Property

    Private MyBestell As String = ""
    Public Property PrjBestellzeichen As String
        Get
            Return MyBestell
        End Get
        Set(value As String)
            MyBestell = value
        End Set
    End Property

    Private MyAngebot As Double = 0
    Public Property PrjAngebotssumme As Double
        Get
            Return MyAngebot
        End Get
        Set(value As Double)
            MyAngebot = value
        End Set
    End Property

    Private MyZeit As Double = 0
    Public Property Projektstunden As Double
        Get
            Return MyZeit
        End Get
        Set(value As Double)
            MyZeit = value
        End Set
    End Property

    ''' <summary>
    ''' ToXElem calls ToXElem on this customer, so it must not be Nothing by then. The parameterless
    ''' constructor creates one, while the full constructor stores whatever it is given.
    ''' </summary>
    Private MyKunde As Kunde
    Public Property PrjKunde As Kunde
        Get
            Return MyKunde
        End Get
        Set(value As Kunde)
            MyKunde = value
        End Set
    End Property

    Private MyVarianten As String
    Public Property PrjVarianten As String
        Get
            Return MyVarianten
        End Get
        Set(value As String)
            MyVarianten = value
        End Set
    End Property

    Private MyVariantenLangtext As String
    Public Property PrjVariantenLangtext As String
        Get
            Return MyVariantenLangtext
        End Get
        Set(value As String)
            MyVariantenLangtext = value
        End Set
    End Property

    Private MyStatus As String
    Public Property PrjStatus As String
        Get
            Return MyStatus
        End Get
        Set(value As String)
            MyStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Yields a maintenance kind only when the reminder kind is Wartung, and the WartungsProjekt
    ''' flag then chooses which kind. Wartung with False gives WartungsAuftrag, while Abgabe with
    ''' True still gives Keine.
    ''' </summary>
    Public ReadOnly Property WartungsArt As eWartungsArt
        Get
            Dim eArt As eWartungsArt = eWartungsArt.Keine
            If Erinnerungsart = ePrjErinnerungsart.Wartung Then
                If WartungsProjekt Then
                    eArt = eWartungsArt.WartungsProjekt
                Else
                    eArt = eWartungsArt.WartungsAuftrag
                End If
            End If
            Return eArt
        End Get
    End Property

    ''' <summary>
    ''' Yields an empty string for every record that WartungsArt does not classify as maintenance.
    ''' </summary>
    Public ReadOnly Property WartungsBezeichnung As String
        Get
            Dim strWert As String
            Select Case WartungsArt
                Case eWartungsArt.WartungsProjekt
                    strWert = "Wart.-Projekt"
                Case eWartungsArt.WartungsAuftrag
                    strWert = "Wart.-Auftr."
                Case Else
                    strWert = ""
            End Select
            Return strWert
        End Get
    End Property

    Private MyWartungPrjNr As String
    Public Property WartungPrjNr As String
        Get
            Return MyWartungPrjNr
        End Get
        Set(value As String)
            MyWartungPrjNr = value
        End Set
    End Property

    Private MyWartungsIntervall As Integer
    Public Property WartungsIntervall As Integer
        Get
            Return MyWartungsIntervall
        End Get
        Set(value As Integer)
            MyWartungsIntervall = value
        End Set
    End Property

    ''' <summary>
    ''' Zero or negative gives "", and 1, 3 and 6 have fixed labels. Any other value is written out,
    ''' so 2 gives "jeden 2. Mon." and 12 gives "jeden 12. Mon.".
    ''' </summary>
    Public ReadOnly Property WartungsIntervallBezeichnung As String
        Get
            Dim strWert As String
            Select Case WartungsIntervall
                Case Is <= 0
                    strWert = ""
                Case 1
                    strWert = "monatlich"
                Case 3
                    strWert = "Quartal"
                Case 6
                    strWert = "halbjährlich"
                Case Else
                    strWert = "jeden " & WartungsIntervall.ToString & ". Mon."
            End Select
            Return strWert
        End Get
    End Property

    Private MyWartungsProjekt As Boolean
    Public Property WartungsProjekt As Boolean
        Get
            Return MyWartungsProjekt
        End Get
        Set(value As Boolean)
            MyWartungsProjekt = value
        End Set
    End Property

#End Region


#Region " Konstruktoren "
    ''' <summary>
    ''' Leaves Bearbeiter, PrjStatus and all maintenance fields at their defaults. The non-nullable
    ''' pDatum widens into Date?, so a record built here always has a date.
    ''' </summary>
    Public Sub New(Art As ePrjErinnerungsart, pDatum As Date, KZ As PrjKennzeichen, Nr As String, Suchbegriff As String, Bezeichnung As String,
                   Sachbearbeiter As String, Bestellzeichen As String, Angebotssumme As Double, Projektzeit As Double,
                   pKunde As Kunde, Varianten As String, VariantenLangtext As String)
        Erinnerungsart = Art
        Datum = pDatum
        Kennzeichen = KZ
        PrjNr = Nr
        PrjSuchbegriff = Suchbegriff
        PrjBezeichnung = Bezeichnung
        PrjSachbearbeiter = Sachbearbeiter
        PrjBestellzeichen = Bestellzeichen
        PrjAngebotssumme = Angebotssumme
        Projektstunden = Projektzeit
        PrjVarianten = Varianten
        PrjVariantenLangtext = VariantenLangtext
        PrjKunde = pKunde
    End Sub
    ''' <summary>
    ''' Leaves Datum as Nothing but creates an empty customer, so ToXElem can serialise the record
    ''' straight away.
    ''' </summary>
    Public Sub New()
        PrjKunde = New Kunde
    End Sub

    ''' <summary>
    ''' Matches the Comparison(Of Projekt) shape, for example for List.Sort. The comparison is
    ''' case-insensitive and textual, so "prj-10" equals "PRJ-10" and "10" sorts before "9".
    ''' </summary>
    Public Shared Function CompareByPrjNr(x As Projekt, y As Projekt) As Integer
        Return String.Compare(x.PrjNr, y.PrjNr, StringComparison.InvariantCultureIgnoreCase)
    End Function
    ''' <summary>
    ''' Orders first by maintenance number, case-insensitively. Within the same number, a record
    ''' flagged WartungsProjekt comes before unflagged ones, and then earlier dates come first.
    ''' </summary>
    Public Shared Function CompareByWartungPrjNr(x As Projekt, y As Projekt) As Integer
        Dim intWert As Integer

        intWert = String.Compare(x.WartungPrjNr, y.WartungPrjNr, StringComparison.InvariantCultureIgnoreCase)
        If intWert <> 0 Then
            Return intWert
        ElseIf x.WartungsProjekt And Not y.WartungsProjekt Then
            Return -1
        ElseIf Not x.WartungsProjekt And y.WartungsProjekt Then
            Return 1
        ElseIf x.Datum < y.Datum Then
            Return -1
        ElseIf x.Datum > y.Datum Then
            Return 1
        Else
            Return 0
        End If
    End Function
#End Region

#Region " XML "

    Public Function ToXElem(Optional pstrElemName As String = "Projekt") As Xml.Linq.XElement
        Dim xElem As New Xml.Linq.XElement(pstrElemName)
        Dim strVal As String

        ' Unspecified mode writes the date and time without any time-zone offset. A record without
        ' a date gets empty text.
        strVal = If(Datum.HasValue, Xml.XmlConvert.ToString(Datum.Value, Xml.XmlDateTimeSerializationMode.Unspecified), "")
        xElem.Add(New Xml.Linq.XElement("Datum", strVal))
        ' Both enums are stored as their integer values, for example Wartung as "7". Turning that
        ' number back into a reminder kind fits SetErinnerungsart, which maps unknown numbers to
        ' Keine.
        strVal = Xml.XmlConvert.ToString(CInt(Erinnerungsart))
        xElem.Add(New Xml.Linq.XElement("Erinnerungsart", strVal))
        strVal = Xml.XmlConvert.ToString(CInt(Kennzeichen))
        xElem.Add(New Xml.Linq.XElement("Kennzeichen", strVal))
        ' XmlConvert formats culture-invariantly, so 1234.5 is always written as "1234.5" whatever
        ' the machine's locale.
        strVal = Xml.XmlConvert.ToString(PrjAngebotssumme)
        xElem.Add(New Xml.Linq.XElement("PrjAngebotssumme", strVal))
        strVal = PrjBestellzeichen
        xElem.Add(New Xml.Linq.XElement("PrjBestellzeichen", strVal))
        strVal = PrjBezeichnung
        xElem.Add(New Xml.Linq.XElement("PrjBezeichnung", strVal))
        strVal = PrjNr
        xElem.Add(New Xml.Linq.XElement("PrjNr", strVal))
        strVal = PrjSachbearbeiter
        xElem.Add(New Xml.Linq.XElement("PrjSachbearbeiter", strVal))
        strVal = PrjStatus
        xElem.Add(New Xml.Linq.XElement("PrjStatus", strVal))
        strVal = PrjSuchbegriff
        xElem.Add(New Xml.Linq.XElement("PrjSuchbegriff", strVal))
        strVal = PrjVarianten
        xElem.Add(New Xml.Linq.XElement("PrjVarianten", strVal))
        strVal = PrjVariantenLangtext
        xElem.Add(New Xml.Linq.XElement("PrjVariantenLangtext", strVal))
        strVal = Xml.XmlConvert.ToString(Projektstunden)
        xElem.Add(New Xml.Linq.XElement("Projektstunden", strVal))
        strVal = WartungPrjNr
        xElem.Add(New Xml.Linq.XElement("WartungPrjNr", strVal))
        strVal = Xml.XmlConvert.ToString(WartungsIntervall)
        xElem.Add(New Xml.Linq.XElement("WartungsIntervall", strVal))
        ' Booleans become "true" or "false".
        strVal = Xml.XmlConvert.ToString(WartungsProjekt)
        xElem.Add(New Xml.Linq.XElement("WartungsProjekt", strVal))

        ' The customer is nested last under the element name PrjKunde, with content defined by
        ' Kunde.ToXElem.
        xElem.Add(PrjKunde.ToXElem("PrjKunde"))
        Return xElem
    End Function
#End Region

End Class
End Namespace
