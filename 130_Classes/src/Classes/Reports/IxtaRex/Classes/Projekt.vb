' Holds one project or repair record for a report, filled either through the full constructor or
' from an XML element by FromXElem, and exposes display strings derived from its stored values.
' Kennzeichen drives Reparatur and KennzeichenBezeichnung. Erinnerungsart together with
' WartungsProjekt drives WartungsArt, which in turn drives WartungsBezeichnung, and
' WartungsIntervall drives its own label. The two shared Compare functions have the Comparison(Of
' Projekt) shape, so they can be passed to List.Sort to order by project number or to group
' maintenance records.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Projekt

        Public Enum PrjKennzeichen
            Projekt = 0
            Reparatur = 1
        End Enum

        Public Enum ePrjErinnerungsart
            Keine = 0
            Wiedervorlage = 1
            Zuschlag = 2
            Abgabe = 3
            Auftragsbeginn = 4
            Auftragsende = 5
            Archiv = 6
            Wartung = 7
        End Enum

        Public Enum eWartungsArt
            Keine = 0
            WartungsProjekt = 1
            WartungsAuftrag = 2
        End Enum

        ''' <summary>
        ''' Orders by PrjNr, ignoring case under invariant culture rules, so "p-10" and "P-10"
        ''' compare equal; a Nothing number sorts before any text.
        ''' </summary>
        Shared Function CompareByPrjNr(x As Projekt, y As Projekt) As Integer
            CompareByPrjNr = String.Compare(x.PrjNr, y.PrjNr, StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Groups records by WartungPrjNr (case-insensitive). Within a group, a record with
        ''' WartungsProjekt set comes before those without it, and the rest are ordered by Datum
        ''' ascending. Example: two records with WartungPrjNr "W1", one a project dated 1 May and
        ''' one an order dated 1 March, put the project first despite its later date.
        ''' </summary>
        Shared Function CompareByWartungPrjNr(x As Projekt, y As Projekt) As Integer
            Dim mintCompare = String.Compare(x.WartungPrjNr, y.WartungPrjNr, StringComparison.InvariantCultureIgnoreCase)
            If mintCompare <> 0 Then
                CompareByWartungPrjNr = mintCompare
            Else
                If x.WartungsProjekt And Not y.WartungsProjekt Then
                    CompareByWartungPrjNr = -1
                ElseIf Not x.WartungsProjekt And y.WartungsProjekt Then
                    CompareByWartungPrjNr = 1
                ElseIf x.Datum < y.Datum Then
                    CompareByWartungPrjNr = -1
                ElseIf x.Datum > y.Datum Then
                    CompareByWartungPrjNr = 1
                Else
                    CompareByWartungPrjNr = 0
                End If
            End If
        End Function


#Region "Properties"

        Private MyArt As ePrjErinnerungsart
        Public Property Erinnerungsart() As ePrjErinnerungsart
            Get
                Return MyArt
            End Get
            Set(ByVal Value As ePrjErinnerungsart)
                MyArt = Value
            End Set
        End Property

        ''' <summary>
        ''' Converts a raw integer by checking it against the enum: a defined value is taken as is
        ''' (4 gives Auftragsbeginn), and anything else, such as 9 or -1, falls back to Keine.
        ''' </summary>
        Public Sub SetErinnerungsart(pintErinnerungsart As Integer)
            MyArt = ePrjErinnerungsart.Keine
            If [Enum].IsDefined(GetType(ePrjErinnerungsart), pintErinnerungsart) Then
                MyArt = CType(pintErinnerungsart, ePrjErinnerungsart)
            End If
        End Sub

        Private MyDatum As Date?
        Public Property Datum() As Date?
            Get
                Return MyDatum
            End Get
            Set(ByVal Value As Date?)
                MyDatum = Value
            End Set
        End Property

        Private MyKZ As PrjKennzeichen
        Public Property Kennzeichen() As PrjKennzeichen
            Get
                Return MyKZ
            End Get
            Set(ByVal Value As PrjKennzeichen)
                MyKZ = Value
            End Set
        End Property

        ''' <summary>
        ''' True for every Kennzeichen except Projekt, so an undefined value also counts as a
        ''' repair.
        ''' </summary>
        Public ReadOnly Property Reparatur() As Boolean
            Get
                If MyKZ = PrjKennzeichen.Projekt Then Return False Else Return True
            End Get
        End Property

        ''' <summary>
        ''' Uses the same split as Reparatur: "Prj" only for Projekt, "Rep" otherwise.
        ''' </summary>
        Public ReadOnly Property KennzeichenBezeichnung() As String
            Get
                If MyKZ = PrjKennzeichen.Projekt Then Return "Prj" Else Return "Rep"
            End Get
        End Property

        Private MyNr As String = ""
        Public Property PrjNr() As String
            Get
                Return MyNr
            End Get
            Set(ByVal Value As String)
                MyNr = Value
            End Set
        End Property

        Private MySuchbegriff As String = ""
        Public Property PrjSuchbegriff() As String
            Get
                Return MySuchbegriff
            End Get
            Set(ByVal Value As String)
                MySuchbegriff = Value
            End Set
        End Property

        Private MyBez As String = ""
        Public Property PrjBezeichnung() As String
            Get
                Return MyBez
            End Get
            Set(ByVal Value As String)
                MyBez = Value
            End Set
        End Property

        Private MySachbearb As String = ""
        Public Property PrjSachbearbeiter() As String
            Get
                Return MySachbearb
            End Get
            Set(ByVal Value As String)
                MySachbearb = Value
            End Set
        End Property

        Private MyBestell As String = ""
        Public Property PrjBestellzeichen() As String
            Get
                Return MyBestell
            End Get
            Set(ByVal Value As String)
                MyBestell = Value
            End Set
        End Property

        Private MyAngebot As Double = 0
        Public Property PrjAngebotssumme() As Double
            Get
                Return MyAngebot
            End Get
            Set(ByVal Value As Double)
                MyAngebot = Value
            End Set
        End Property

        Private MyZeit As Double = 0
        Public Property Projektstunden() As Double
            Get
                Return MyZeit
            End Get
            Set(ByVal Value As Double)
                MyZeit = Value
            End Set
        End Property

        Private MyKunde As Kunde
        Public Property PrjKunde() As Kunde
            Get
                Return MyKunde
            End Get
            Set(ByVal Value As Kunde)
                MyKunde = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the string fields above, this field and the later string fields have no initial
        ''' value and stay Nothing until they are set.
        ''' </summary>
        Private MyVarianten As String
        Public Property PrjVarianten() As String
            Get
                Return MyVarianten
            End Get
            Set(ByVal Value As String)
                MyVarianten = Value
            End Set
        End Property

        Private MyStatus As String
        Public Property PrjStatus() As String
            Get
                Return MyStatus
            End Get
            Set(ByVal Value As String)
                MyStatus = Value
            End Set
        End Property

        ''' <summary>
        ''' Derived, not stored: the result is Keine unless Erinnerungsart is Wartung; in that case
        ''' WartungsProjekt picks WartungsProjekt (True) or WartungsAuftrag (False).
        ''' </summary>
        Public ReadOnly Property WartungsArt() As eWartungsArt
            Get
                WartungsArt = eWartungsArt.Keine
                If Erinnerungsart = ePrjErinnerungsart.Wartung Then
                    If WartungsProjekt Then
                        WartungsArt = eWartungsArt.WartungsProjekt
                    Else
                        WartungsArt = eWartungsArt.WartungsAuftrag
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property WartungsBezeichnung As String
            Get
                Select Case WartungsArt
                    Case eWartungsArt.WartungsProjekt : Return "Wart.-Projekt"
                    Case eWartungsArt.WartungsAuftrag : Return "Wart.-Auftr."
                    Case Else : Return ""
                End Select
            End Get
        End Property

        Private MyWartungPrjNr As String
        Public Property WartungPrjNr() As String
            Get
                Return MyWartungPrjNr
            End Get
            Set(ByVal Value As String)
                MyWartungPrjNr = Value
            End Set
        End Property

        Private MyWartungsIntervall As Integer
        Public Property WartungsIntervall() As Integer
            Get
                Return MyWartungsIntervall
            End Get
            Set(ByVal Value As Integer)
                MyWartungsIntervall = Value
            End Set
        End Property

        ''' <summary>
        ''' Below 1 gives an empty string, and 1, 3 and 6 have fixed words. Any other value is
        ''' spelled as a count, so 2 gives "jeden 2. Mon." and 12 gives "jeden 12. Mon.".
        ''' </summary>
        Public ReadOnly Property WartungsIntervallBezeichnung As String
            Get
                Select Case WartungsIntervall
                    Case Is < 1 : Return ""
                    Case 1 : Return "monatlich"
                    Case 3 : Return "Quartal"
                    Case 6 : Return "halbjährlich"
                    Case Else : Return "jeden " & WartungsIntervall.ToString & ". Mon."
                End Select
            End Get
        End Property


        Private MyWartungsProjekt As Boolean
        Public Property WartungsProjekt() As Boolean
            Get
                Return MyWartungsProjekt
            End Get
            Set(ByVal Value As Boolean)
                MyWartungsProjekt = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Sets the core fields only: PrjStatus, WartungPrjNr, WartungsIntervall and
        ''' WartungsProjekt keep their defaults. pKunde is stored as given, so it may be Nothing.
        ''' </summary>
        Public Sub New(ByVal Art As ePrjErinnerungsart, ByVal pDatum As Date, ByVal KZ As PrjKennzeichen, ByVal Nr As String, ByVal Suchbegriff As String, _
                ByVal Bezeichnung As String, ByVal Sachbearbeiter As String, ByVal Bestellzeichen As String, _
                ByVal Angebotssumme As Double, ByVal Projektzeit As Double, ByVal pKunde As Kunde, ByVal Varianten As String)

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
            PrjKunde = pKunde
        End Sub

        ''' <summary>
        ''' Creates an empty Kunde so that PrjKunde is not Nothing on a fresh record.
        ''' </summary>
        Public Sub New()
            PrjKunde = New Kunde
        End Sub

        ''' <summary>
        ''' Fills every property from child elements of pXElem, looked up by name. Each named child
        ''' must be present, because Element returns Nothing for a missing one and reading Value
        ''' then throws a NullReferenceException. Numbers, booleans and dates go through XmlConvert,
        ''' so they must be in XML schema format (for example "1234.5" and "true"), independent of
        ''' the current culture.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            ' An empty Datum element yields a record without a date. Otherwise the text is parsed
            ' with XmlDateTimeSerializationMode.Unspecified, so the result has
            ' DateTimeKind.Unspecified.
            If Not String.IsNullOrEmpty(pXElem.Element("Datum").Value) Then Datum = Xml.XmlConvert.ToDateTime(pXElem.Element("Datum").Value, Xml.XmlDateTimeSerializationMode.Unspecified) Else Datum = Nothing
            ' The integer is cast without the range check that SetErinnerungsart applies, so an
            ' undefined value is kept as is, and WartungsArt then treats it as Keine.
            Erinnerungsart = CType(Xml.XmlConvert.ToInt32(pXElem.Element("Erinnerungsart").Value), ePrjErinnerungsart)
            Kennzeichen = CType(Xml.XmlConvert.ToInt32(pXElem.Element("Kennzeichen").Value), PrjKennzeichen)
            PrjAngebotssumme = Xml.XmlConvert.ToDouble(pXElem.Element("PrjAngebotssumme").Value)
            PrjBestellzeichen = pXElem.Element("PrjBestellzeichen").Value
            PrjBezeichnung = pXElem.Element("PrjBezeichnung").Value
            PrjNr = pXElem.Element("PrjNr").Value
            PrjSachbearbeiter = pXElem.Element("PrjSachbearbeiter").Value
            PrjStatus = pXElem.Element("PrjStatus").Value
            PrjSuchbegriff = pXElem.Element("PrjSuchbegriff").Value
            PrjVarianten = pXElem.Element("PrjVarianten").Value
            Projektstunden = Xml.XmlConvert.ToDouble(pXElem.Element("Projektstunden").Value)
            WartungPrjNr = pXElem.Element("WartungPrjNr").Value
            WartungsIntervall = Xml.XmlConvert.ToInt32(pXElem.Element("WartungsIntervall").Value)
            WartungsProjekt = Xml.XmlConvert.ToBoolean(pXElem.Element("WartungsProjekt").Value)

            ' A fresh Kunde is created before loading, so no customer data from an earlier call
            ' carries over.
            PrjKunde = New Kunde
            PrjKunde.FromXElem(pXElem.Element("PrjKunde"))
        End Sub

    End Class

End Namespace
