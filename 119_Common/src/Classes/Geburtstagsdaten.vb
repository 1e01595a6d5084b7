' Holds reminder and birthday records with their linked customer data, builds display text from
' them and turns them into XML trees. Erinnerung and Geburtstag each write their own fields as
' child elements and then nest the ToXElem output of their linked Projekt or Kunde. Erinnerungen
' and Geburtstage wrap the list their ListeBase base provides in one parent element by calling
' each item's ToXElem. Geburtstag builds address and contact text from its own fields and uses the
' linked Kunde's formatted address only when its own fields give nothing. Kunde treats a Chr(187)
' character inside its first phone field as a split point.
Imports System.Xml.Linq
Imports Common.VB.Dialogs

Namespace Classes
''' <summary>
''' Each property stores its value unchanged. String properties start empty, except ProjektNr, which
''' stays Nothing until set; ErinnerungProjekt also stays Nothing until set.
''' </summary>
Public Class Erinnerung
    Private MyDatum As Date
    Public Property Datum() As Date
        Get
            Return MyDatum
        End Get
        Set(ByVal value As Date)
            MyDatum = value
        End Set
    End Property
    Private MyTitel As String = ""
    Public Property Titel() As String
        Get
            Return MyTitel
        End Get
        Set(ByVal value As String)
            MyTitel = value
        End Set
    End Property
    Private MyTaetigkeit As String = ""
    Public Property Taetigkeit() As String
        Get
            Return MyTaetigkeit
        End Get
        Set(ByVal value As String)
            MyTaetigkeit = value
        End Set
    End Property
    Private MyMitarbeiter As String = ""
    Public Property Mitarbeiter() As String
        Get
            Return MyMitarbeiter
        End Get
        Set(ByVal value As String)
            MyMitarbeiter = value
        End Set
    End Property
    Private MyProjekt As Projekt
    Public Property ErinnerungProjekt() As Projekt
        Get
            Return MyProjekt
        End Get
        Set(ByVal value As Projekt)
            MyProjekt = value
        End Set
    End Property
    Private MyTatNr As Long
    Public Property TatNr() As Long
        Get
            Return MyTatNr
        End Get
        Set(ByVal value As Long)
            MyTatNr = value
        End Set
    End Property
    Private MyProjektNr As String
    Public Property ProjektNr() As String
        Get
            Return MyProjektNr
        End Get
        Set(ByVal value As String)
            MyProjektNr = value
        End Set
    End Property
    Private MyReparatur As Boolean
    Public Property Reparatur() As Boolean
        Get
            Return MyReparatur
        End Get
        Set(ByVal value As Boolean)
            MyReparatur = value
        End Set
    End Property
    ''' <summary>
    ''' pBezeichnung is stored as Taetigkeit. ProjektNr, TatNr, Reparatur and ErinnerungProjekt keep
    ''' their defaults and have to be assigned separately.
    ''' </summary>
    Sub New(pDatum As Date,
            pTitel As String,
            pBezeichnung As String,
            pMitarbeiter As String)
        Datum = pDatum
        Titel = pTitel
        Taetigkeit = pBezeichnung
        Mitarbeiter = pMitarbeiter
    End Sub
    Sub New()
    End Sub
    ''' <summary>
    ''' Child elements are added in alphabetical order of their names, followed by the nested
    ''' project element; pstrElemName names only the outer element.
    ''' </summary>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "Erinnerung") As XElement
        Dim xelem As New XElement(pstrElemName)
        Dim txt As String = ""
        ' Unspecified mode writes the date and time without any time-zone suffix.
        txt = Xml.XmlConvert.ToString(Datum, Xml.XmlDateTimeSerializationMode.Unspecified)
        xelem.Add(New XElement("Datum", txt))
        txt = Mitarbeiter
        xelem.Add(New XElement("Mitarbeiter", txt))
        ' An unset ProjektNr is Nothing, which XElement takes as no content and writes as an empty
        ' element.
        txt = ProjektNr
        xelem.Add(New XElement("ProjektNr", txt))
        ' XmlConvert writes the Boolean as lowercase true or false and the Long in invariant form,
        ' independent of the current culture.
        txt = Xml.XmlConvert.ToString(Reparatur)
        xelem.Add(New XElement("Reparatur", txt))
        txt = Taetigkeit
        xelem.Add(New XElement("Taetigkeit", txt))
        txt = Xml.XmlConvert.ToString(TatNr)
        xelem.Add(New XElement("TatNr", txt))
        txt = Titel
        xelem.Add(New XElement("Titel", txt))

        ' ErinnerungProjekt has to be set before this call: unlike Kunde in Geburtstag.ToXElem, no
        ' empty placeholder is substituted here.
        xelem.Add(ErinnerungProjekt.ToXElem("ErinnerungProjekt"))

        Return xelem
    End Function

End Class

''' <summary>
''' Collection of reminders built on ListeBase; Clear empties the underlying Liste directly.
''' </summary>
Public Class Erinnerungen
    Inherits ListeBase(Of Erinnerung)
    Public Sub Clear()
        Liste.Clear()
    End Sub
    Sub New()
    End Sub

    Public Function ToXElem(Optional ByVal pstrElemName As String = "Erinnerungen") As XElement
        Dim xelem As New XElement(pstrElemName)
        ' Items are written in the order SortierteListe returns them, each under the fixed name
        ' Erinnerung whatever pstrElemName is.
        SortierteListe.ForEach(Sub(o As Erinnerung) xelem.Add(o.ToXElem("Erinnerung")))
        Return xelem
    End Function

End Class

Public Class Geburtstag
    Private MyDatum As Date
    Public Property Datum() As Date
        Get
            Return MyDatum
        End Get
        Set(ByVal value As Date)
            MyDatum = value
        End Set
    End Property
    ''' <summary>
    ''' Gives the age reached at the next birthday, judged by month only. If the birth month is
    ''' earlier than the current month, this year's birthday is taken as passed and one year is
    ''' added. Example: birth month 3 and current month 6 give the current year plus one, minus the
    ''' birth year. In month 3 itself, or in any later month, nothing is added. The time part of
    ''' MyDatum is ignored.
    ''' </summary>
    Public ReadOnly Property Alter() As Integer
        Get
            Dim intAlter As Integer = 0
            Try
                Dim Geburtstag As Date = MyDatum.Date
                Dim Heute As Date = Date.Today
                Dim intJahr As Integer = Heute.Year
                If Geburtstag.Month < Heute.Month Then
                    intJahr = intJahr + 1
                End If

                intAlter = intJahr - Geburtstag.Year
            Catch ex As Exception
                CdMsgBox.ShowErr(ex)
            End Try
            Return intAlter
        End Get
    End Property
    Private MyName As String = ""
    Public Property Name() As String
        Get
            Return MyName
        End Get
        Set(ByVal value As String)
            MyName = value
        End Set
    End Property

    Private MyStrasse As String = ""
    Public Property Strasse() As String
        Get
            Return MyStrasse
        End Get
        Set(ByVal value As String)
            MyStrasse = value
        End Set
    End Property
    Private MyPLZ As String = ""
    Public Property PLZ() As String
        Get
            Return MyPLZ
        End Get
        Set(ByVal value As String)
            MyPLZ = value
        End Set
    End Property
    Private MyOrt As String = ""
    Public Property Ort() As String
        Get
            Return MyOrt
        End Get
        Set(ByVal value As String)
            MyOrt = value
        End Set
    End Property
    Private MyTel As String = ""
    Public Property Telefon() As String
        Get
            Return MyTel
        End Get
        Set(ByVal value As String)
            MyTel = value
        End Set
    End Property
    Private MyMobil As String = ""
    Public Property Mobil() As String
        Get
            Return MyMobil
        End Get
        Set(ByVal value As String)
            MyMobil = value
        End Set
    End Property
    Private MyMail As String = ""
    Public Property Mail() As String
        Get
            Return MyMail
        End Get
        Set(ByVal value As String)
            MyMail = value
        End Set
    End Property
    ''' <summary>
    ''' MyNotiz has no initializer, so Notiz stays Nothing until set, and ToXElem then writes an
    ''' empty Notiz element.
    ''' </summary>
    Private MyNotiz As String
    Public Property Notiz() As String
        Get
            Return MyNotiz
        End Get
        Set(ByVal value As String)
            MyNotiz = value
        End Set
    End Property

    Private MyKunde As Kunde
    Public Property Kunde() As Kunde
        Get
            Return MyKunde
        End Get
        Set(ByVal value As Kunde)
            MyKunde = value
        End Set
    End Property
    Private Bild As String = ""

    Public Property Bildpfad() As String
        Get
            Return Bild
        End Get
        Set(ByVal value As String)
            Bild = value
        End Set
    End Property
    Private MyVorschauTageGeburtstag As Integer
    Public Property VorschauTageGeburtstag() As Integer
        Get
            Return MyVorschauTageGeburtstag
        End Get
        Set(ByVal value As Integer)
            MyVorschauTageGeburtstag = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a multi-line address: Name, then PLZ and Ort on one line, then the phone; Strasse is
    ''' not included. A one-character phone is skipped because the test is Length &gt; 1. Example:
    ''' Name A, Ort B and no PLZ or phone give A CRLF B CRLF, which is trimmed to A CRLF B. Only
    ''' when none of these fields yields text is the linked Kunde's KundenAdresse used.
    ''' </summary>
    Public ReadOnly Property Adresse() As String
        Get
            Dim strRetval As String = ""

            If Name.Length > 0 Then strRetval = Name + vbNewLine

            If PLZ.Length > 0 Then strRetval = strRetval + PLZ + " "
            If Ort.Length > 0 Then strRetval = strRetval + Ort + vbNewLine
            If Telefon.Length > 1 Then strRetval = strRetval + "Tel: " + Telefon

            If strRetval.Length > 0 Then
                ' vbNewLine is the two characters CR LF, so the last two characters are compared
                ' and cut. Every non-empty result in this property is at least two characters
                ' long, so Substring never starts below zero here.
                If strRetval.Substring(strRetval.Length - 2) = vbNewLine Then
                    strRetval = strRetval.Substring(0, strRetval.Length - 2)
                End If
            End If

            If (strRetval.Length = 0) AndAlso (Kunde IsNot Nothing) Then
                strRetval = Kunde.KundenAdresse
            End If

            Return strRetval
        End Get
    End Property
    ''' <summary>
    ''' Short form with only Name and phone, each on its own line. It uses Kunde.KundenAdresseKurz
    ''' when both are empty and a Kunde is linked.
    ''' </summary>
    Public ReadOnly Property AdresseKurz() As String
        Get
            Dim strRetval As String = ""

            If Name.Length > 0 Then strRetval = Name + vbNewLine
            If Telefon.Length > 1 Then strRetval = strRetval + "Tel: " + Telefon + vbNewLine

            If strRetval.Length > 0 Then
                If strRetval.Substring(strRetval.Length - 2) = vbNewLine Then
                    strRetval = strRetval.Substring(0, strRetval.Length - 2)
                End If
            End If

            If (strRetval.Length = 0) AndAlso (Kunde IsNot Nothing) Then
                strRetval = Kunde.KundenAdresseKurz
            End If

            Return strRetval
        End Get
    End Property

    ''' <summary>
    ''' Lists Telefon, Mobil and Mail one per line, with no labels and no fallback to Kunde. Unlike
    ''' Adresse, a one-character Telefon is included.
    ''' </summary>
    Public ReadOnly Property Kontaktdaten() As String
        Get
            Dim strRetval As String = ""
            If Telefon.Length > 0 Then strRetval = strRetval + Telefon + vbNewLine
            If Mobil.Length > 0 Then strRetval = strRetval + Mobil + vbNewLine
            If Mail.Length > 0 Then strRetval = strRetval + Mail

            If strRetval.Length > 0 Then
                If strRetval.Substring(strRetval.Length - 2) = vbNewLine Then
                    strRetval = strRetval.Substring(0, strRetval.Length - 2)
                End If
            End If
            Return strRetval
        End Get
    End Property

    ''' <summary>
    ''' With a linked Kunde the result is Name, a line break and KundeName1, even when Name is
    ''' empty; otherwise it is just Name.
    ''' </summary>
    Public ReadOnly Property NameUndFirma() As String
        Get
            Dim strRetval As String
            If Kunde IsNot Nothing Then
                strRetval = Name + vbNewLine + Kunde.KundeName1
            Else
                strRetval = Name
            End If

            Return strRetval
        End Get
    End Property

    ''' <summary>
    ''' Mobil, Mail, Notiz, Bildpfad and VorschauTageGeburtstag are not set here and keep their
    ''' defaults. pKunde may be Nothing, and Adresse, AdresseKurz, NameUndFirma and ToXElem each
    ''' check for that.
    ''' </summary>
    Sub New(pDatum As Date,
            pName As String,
            pStrasse As String,
            pPLZ As String,
            pOrt As String,
            pTelefon As String,
            pKunde As Kunde)
        Datum = pDatum
        Name = pName
        Strasse = pStrasse
        PLZ = pPLZ
        Ort = pOrt
        Telefon = pTelefon
        Kunde = pKunde
    End Sub
    Sub New()
    End Sub

    ''' <summary>
    ''' Same layout as Erinnerung.ToXElem: child elements in alphabetical order of their names, then
    ''' the nested customer element.
    ''' </summary>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "Geburtstag") As XElement
        Dim xelem As New XElement(pstrElemName)

        Dim txt As String = Bildpfad
        xelem.Add(New XElement("Bildpfad", txt))
        txt = Xml.XmlConvert.ToString(Datum, Xml.XmlDateTimeSerializationMode.Unspecified)
        xelem.Add(New XElement("Datum", txt))
        txt = Mail
        xelem.Add(New XElement("Mail", txt))
        txt = Mobil
        xelem.Add(New XElement("Mobil", txt))
        txt = Name
        xelem.Add(New XElement("Name", txt))
        txt = Notiz
        xelem.Add(New XElement("Notiz", txt))
        txt = Ort
        xelem.Add(New XElement("Ort", txt))
        txt = PLZ
        xelem.Add(New XElement("PLZ", txt))
        txt = Strasse
        xelem.Add(New XElement("Strasse", txt))
        txt = Telefon
        xelem.Add(New XElement("Telefon", txt))
        ' XmlConvert writes the integer in invariant form.
        txt = Xml.XmlConvert.ToString(VorschauTageGeburtstag)
        xelem.Add(New XElement("VorschauTageGeburtstag", txt))

        ' Employees' birthdays have no customer: an empty Kunde element is written, so readers
        ' always find one.
        xelem.Add(If(Kunde, New Kunde).ToXElem("Kunde"))

        Return xelem
    End Function


End Class

Public Class Geburtstage
    Inherits ListeBase(Of Geburtstag)


    Public Function ToXElem(Optional ByVal pstrElemName As String = "Geburtstage") As XElement
        Dim xelem As New XElement(pstrElemName)
        ' Items are written in the order SortierteListe returns them, each under the fixed name
        ' Geburtstag; pstrElemName names only the parent.
        SortierteListe.ForEach(Sub(o As Geburtstag) xelem.Add(o.ToXElem("Geburtstag")))
        Return xelem
    End Function

End Class

''' <summary>
''' Customer record. All string fields start empty, and the address properties rely on them not
''' being Nothing for their Length checks.
''' </summary>
Public Class Kunde
    Private MyKNr As String = ""
    Public Property KundeNr() As String
        Get
            Return MyKNr
        End Get
        Set(ByVal value As String)
            MyKNr = value
        End Set
    End Property

    Private MyArt As String = ""
    Public Property Art() As String
        Get
            Return MyArt
        End Get
        Set(ByVal value As String)
            MyArt = value
        End Set
    End Property
    Private MyName1 As String = ""
    Public Property KundeName1() As String
        Get
            Return MyName1
        End Get
        Set(ByVal value As String)
            MyName1 = value
        End Set
    End Property

    Private MyName2 As String = ""
    Public Property KundeName2() As String
        Get
            Return MyName2
        End Get
        Set(ByVal value As String)
            MyName2 = value
        End Set
    End Property
    Private MyStrasse As String = ""
    Public Property KundeStrasse() As String
        Get
            Return MyStrasse
        End Get
        Set(ByVal value As String)
            MyStrasse = value
        End Set
    End Property
    Private MyPLZ As String = ""
    Public Property KundePLZ() As String
        Get
            Return MyPLZ
        End Get
        Set(ByVal value As String)
            MyPLZ = value
        End Set
    End Property
    Private MyOrt As String = ""
    Public Property KundeOrt() As String
        Get
            Return MyOrt
        End Get
        Set(ByVal value As String)
            MyOrt = value
        End Set
    End Property
    Private MyTel1 As String = ""
    Public Property KundeTelefon1() As String
        Get
            Return MyTel1
        End Get
        Set(ByVal value As String)
            MyTel1 = value
        End Set
    End Property
    Private MyTel2 As String = ""
    Public Property KundeTelefon2() As String
        Get
            Return MyTel2
        End Get
        Set(ByVal value As String)
            MyTel2 = value
        End Set
    End Property
    Private MyMobil As String = ""
    Public Property KundeMobil() As String
        Get
            Return MyMobil
        End Get
        Set(ByVal value As String)
            MyMobil = value
        End Set
    End Property
    ''' <summary>
    ''' Short customer block: KundeName1, then PLZ and Ort, then phone, then mobile. A one-character
    ''' first phone is skipped. If KundeTelefon1 contains the Chr(187) character, only the text
    ''' after its first occurrence is shown. Each part ends with CR LF, and the last one is trimmed
    ''' below.
    ''' </summary>
    Public ReadOnly Property KundenAdresseKurz() As String
        Get
            Dim strRetval As String = ""

            If KundeName1.Length > 0 Then strRetval = KundeName1 + vbNewLine

            If KundePLZ.Length > 0 Then strRetval = strRetval + KundePLZ + " "
            If KundeOrt.Length > 0 Then strRetval = strRetval + KundeOrt + vbNewLine
            If KundeTelefon1.Length > 1 Then
                If KundeTelefon1.IndexOf(Chr(187)) < 0 Then
                    strRetval = strRetval + "Tel: " + KundeTelefon1 + vbNewLine
                Else
                    strRetval = strRetval + "Tel: " + KundeTelefon1.Substring(KundeTelefon1.IndexOf(Chr(187)) + 1) + vbNewLine
                End If
            End If
            If KundeMobil.Length > 0 Then strRetval = strRetval + "Mobil: " + KundeMobil + vbNewLine

            If strRetval.Length > 0 Then
                If strRetval.Substring(strRetval.Length - 2) = vbNewLine Then
                    strRetval = strRetval.Substring(0, strRetval.Length - 2)
                End If
            End If
            Return strRetval
        End Get
    End Property

    ''' <summary>
    ''' Full customer block: adds KundeName2 and KundeStrasse to the short form and can show two
    ''' phone lines; KundeTelefon2 is not used.
    ''' </summary>
    Public ReadOnly Property KundenAdresse() As String
        Get
            Dim strRetval As String = ""

            If KundeName1.Length > 0 Then strRetval = KundeName1 + vbNewLine
            If KundeName2.Length > 0 Then strRetval = strRetval + KundeName2 + vbNewLine
            If KundeStrasse.Length > 0 Then strRetval = strRetval + KundeStrasse + vbNewLine
            If KundePLZ.Length > 0 Then strRetval = strRetval + KundePLZ + " "
            If KundeOrt.Length > 0 Then strRetval = strRetval + KundeOrt + vbNewLine
            If KundeTelefon1.Length > 1 Then
                If KundeTelefon1.IndexOf(Chr(187)) < 0 Then
                    strRetval = strRetval + "Tel: " + KundeTelefon1 + vbNewLine
                Else
                    ' With the Chr(187) marker, the text after it is shown first. When the marker
                    ' is not the first character, the text before it follows as a second Tel line,
                    ' cut one character short of the marker. Example: a marker at index 4 gives
                    ' characters 5 onward, then characters 0 to 2.
                    strRetval = strRetval + "Tel: " + KundeTelefon1.Substring(KundeTelefon1.IndexOf(Chr(187)) + 1) + vbNewLine
                    If KundeTelefon1.IndexOf(Chr(187)) > 0 Then
                        strRetval = strRetval + "Tel: " + KundeTelefon1.Substring(0, KundeTelefon1.IndexOf(Chr(187)) - 1) + vbNewLine
                    End If
                End If
            End If
            ' Mobil gets no trailing line break, so the trim below only acts when Mobil is empty.
            If KundeMobil.Length > 0 Then strRetval = strRetval + "Mobil: " + KundeMobil

            If strRetval.Length > 0 Then
                If strRetval.Substring(strRetval.Length - 2) = vbNewLine Then
                    strRetval = strRetval.Substring(0, strRetval.Length - 2)
                End If
            End If
            Return strRetval
        End Get
    End Property

    ''' <summary>
    ''' Art is not a parameter and stays empty unless it is set afterwards.
    ''' </summary>
    Sub New(ByVal KundenNummer As String,
            ByVal KundenName1 As String, ByVal KundenName2 As String,
            ByVal KundenStrasse As String,
            ByVal KundenPLZ As String, ByVal KundenOrt As String,
            ByVal KundenTel1 As String, ByVal KundenTel2 As String,
            ByVal KundenMobil As String)

        KundeNr = KundenNummer

        KundeName1 = KundenName1
        KundeName2 = KundenName2
        KundeStrasse = KundenStrasse
        KundePLZ = KundenPLZ
        KundeOrt = KundenOrt
        KundeTelefon1 = KundenTel1
        KundeTelefon2 = KundenTel2
        KundeMobil = KundenMobil
    End Sub

    Sub New()
    End Sub

    ''' <summary>
    ''' Writes all ten fields in alphabetical order of element name, including Art and
    ''' KundeTelefon2, which neither address property uses.
    ''' </summary>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "Kunde") As XElement
        Dim xelem As New XElement(pstrElemName)

        Dim txt As String = Art
        xelem.Add(New XElement("Art", txt))
        txt = KundeMobil
        xelem.Add(New XElement("KundeMobil", txt))
        txt = KundeName1
        xelem.Add(New XElement("KundeName1", txt))
        txt = KundeName2
        xelem.Add(New XElement("KundeName2", txt))
        txt = KundeNr
        xelem.Add(New XElement("KundeNr", txt))
        txt = KundeOrt
        xelem.Add(New XElement("KundeOrt", txt))
        txt = KundePLZ
        xelem.Add(New XElement("KundePLZ", txt))
        txt = KundeStrasse
        xelem.Add(New XElement("KundeStrasse", txt))
        txt = KundeTelefon1
        xelem.Add(New XElement("KundeTelefon1", txt))
        txt = KundeTelefon2
        xelem.Add(New XElement("KundeTelefon2", txt))
        Return xelem
    End Function

End Class

End Namespace
