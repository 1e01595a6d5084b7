' Describes one birthday contact: birth date, name, address, phone, mobile, mail, note, picture
' path, a preview-days setting and an optional linked Kunde, read from XML. Derived properties
' give the age and several display strings. The address variants fall back to the Kunde's own
' address text when the local fields produce nothing. Geburtstage builds one instance per child
' element via FromXElem.
Imports System.Windows
Imports System.Xml.Linq
Imports Common.VB.Dialogs

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Geburtstag
        Private MyDatum As Date
        Private MyName As String = ""
        Private MyStrasse As String = ""
        Private MyPLZ As String = ""
        Private MyOrt As String = ""
        Private MyTel As String = ""
        Private MyMobil As String = ""
        Private MyMail As String = ""
        ''' <summary>
        ''' Starts as Nothing, unlike the other string fields; FromXElem sets it to the element's
        ''' text.
        ''' </summary>
        Private MyNotiz As String
        Private MyKunde As Kunde
        Private Bild As String = ""
        Private MyVorschauTageGeburtstag As Integer


        Public Property Datum As Date
            Get
                Return MyDatum
            End Get
            Set(ByVal value As Date)
                MyDatum = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the age reached at the next birthday, judged by month only. If the birth month
        ''' is earlier than the current month, that birthday falls next year, so one is added to the
        ''' current year before subtracting the birth year. Example: born in March with today in
        ''' June gives current year + 1 − birth year; born in June or later gives current year −
        ''' birth year, whatever the day. An exception shows an error dialog and yields 0.
        ''' </summary>
        Public ReadOnly Property Alter As Integer
            Get
                Dim iAusgabe As Integer = 0
                Try
                    With MyDatum.Date
                        Dim dHeute As Date = Date.Today
                        Dim iJahr As Integer = dHeute.Year
                        If .Month < dHeute.Month Then iJahr += 1
                        iAusgabe = iJahr - .Year
                    End With
                Catch ex As Exception
                    CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                End Try
                Return iAusgabe
            End Get
        End Property

        Public Property Name As String
            Get
                Return MyName
            End Get
            Set(ByVal value As String)
                MyName = value
            End Set
        End Property
        Public Property Strasse As String
            Get
                Return MyStrasse
            End Get
            Set(ByVal value As String)
                MyStrasse = value
            End Set
        End Property
        Public Property PLZ As String
            Get
                Return MyPLZ
            End Get
            Set(ByVal value As String)
                MyPLZ = value
            End Set
        End Property
        Public Property Ort As String
            Get
                Return MyOrt
            End Get
            Set(ByVal value As String)
                MyOrt = value
            End Set
        End Property
        Public Property Telefon As String
            Get
                Return MyTel
            End Get
            Set(ByVal value As String)
                MyTel = value
            End Set
        End Property
        Public Property Mobil As String
            Get
                Return MyMobil
            End Get
            Set(ByVal value As String)
                MyMobil = value
            End Set
        End Property
        Public Property Mail As String
            Get
                Return MyMail
            End Get
            Set(ByVal value As String)
                MyMail = value
            End Set
        End Property
        Public Property Notiz As String
            Get
                Return MyNotiz
            End Get
            Set(ByVal value As String)
                MyNotiz = value
            End Set
        End Property
        Public Property Kunde As Kunde
            Get
                Return MyKunde
            End Get
            Set(ByVal value As Kunde)
                MyKunde = value
            End Set
        End Property

        Public Property Bildpfad As String
            Get
                Return Bild
            End Get
            Set(ByVal value As String)
                Bild = value
            End Set
        End Property

        Public Property VorschauTageGeburtstag As Integer
            Get
                Return MyVorschauTageGeburtstag
            End Get
            Set(ByVal value As Integer)
                MyVorschauTageGeburtstag = value
            End Set
        End Property
        ''' <summary>
        ''' Joins name, PLZ with Ort, and phone (only with at least two characters) into lines,
        ''' skipping empty fields; the street is not included. A trailing CrLf is cut off, so Name
        ''' "A" and Ort "B" give "A" CrLf "B". If nothing was collected and a Kunde is linked,
        ''' Kunde.KundenAdresse is returned instead.
        ''' </summary>
        Public ReadOnly Property Adresse As String
            Get
                Dim re As String = ""
                If Name.Length > 0 Then re &= Name & vbCrLf
                If PLZ.Length > 0 Then re &= PLZ & " "
                If Ort.Length > 0 Then re &= Ort & vbCrLf
                If Telefon.Length > 1 Then re &= "Tel: " & Telefon

                If re.Length > 0 Then
                    If re.Substring(re.Length - 2) = vbCrLf Then re = re.Substring(0, re.Length - 2)
                End If

                If re.Length = 0 AndAlso Not Kunde Is Nothing Then
                    re = Kunde.KundenAdresse
                End If

                Return re
            End Get
        End Property

        ''' <summary>
        ''' Uses only name and phone, with the same trailing-CrLf trim. When both are empty it falls
        ''' back to Kunde.KundenAdresseKurz if a Kunde is set.
        ''' </summary>
        Public ReadOnly Property AdresseKurz As String
            Get
                Dim re As String = ""
                If Name.Length > 0 Then re &= Name & vbCrLf

                If Telefon.Length > 1 Then re &= "Tel: " & Telefon & vbCrLf

                If re.Length > 0 Then
                    If re.Substring(re.Length - 2) = vbCrLf Then re = re.Substring(0, re.Length - 2)
                End If

                If re.Length = 0 AndAlso Not Kunde Is Nothing Then
                    re = Kunde.KundenAdresseKurz
                End If
                Return re
            End Get
        End Property

        ''' <summary>
        ''' Lists phone, mobile and mail one per line without labels, each included only when
        ''' non-empty, then drops a final CrLf.
        ''' </summary>
        Public ReadOnly Property Kontaktdaten As String
            Get
                Dim re As String = ""

                If Telefon.Length > 0 Then re &= Telefon & vbCrLf
                If Mobil.Length > 0 Then re &= Mobil & vbCrLf
                If Mail.Length > 0 Then re &= Mail

                If re.Length > 0 Then
                    If re.Substring(re.Length - 2) = vbCrLf Then re = re.Substring(0, re.Length - 2)
                End If

                Return re
            End Get
        End Property

        ''' <summary>
        ''' Adds the linked Kunde's KundeName1 as a second line when a Kunde is set. After FromXElem
        ''' a Kunde always exists, so the second line is then present even if it is empty.
        ''' </summary>
        Public ReadOnly Property NameUndFirma As String
            Get
                If Not Kunde Is Nothing Then
                    Return Name & vbCrLf & Kunde.KundeName1
                Else
                    Return Name
                End If
            End Get
        End Property

        ''' <summary>
        ''' Mobil, Mail, Notiz, Bildpfad and the preview days stay at their defaults.
        ''' </summary>
        Public Sub New(ByVal pDatum As Date,
                       ByVal pName As String,
                       ByVal pStrasse As String,
                       ByVal pPLZ As String,
                       ByVal pOrt As String,
                       ByVal pTelefon As String,
                       ByVal pKunde As Kunde)
            Datum = pDatum
            Name = pName
            Strasse = pStrasse
            PLZ = pPLZ
            Ort = pOrt
            Telefon = pTelefon
            Kunde = pKunde
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Every named child element, including Kunde, must be present, since reading Value on a
        ''' missing element throws. A new Kunde object is always created and filled from the nested
        ''' element, so after loading, the Kunde fallbacks in the address properties see a non-null
        ''' Kunde.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            Bildpfad = pXElem.Element("Bildpfad").Value
            Datum = Xml.XmlConvert.ToDateTime(pXElem.Element("Datum").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            Mail = pXElem.Element("Mail").Value
            Mobil = pXElem.Element("Mobil").Value
            Name = pXElem.Element("Name").Value
            Notiz = pXElem.Element("Notiz").Value
            Ort = pXElem.Element("Ort").Value
            PLZ = pXElem.Element("PLZ").Value
            Strasse = pXElem.Element("Strasse").Value
            Telefon = pXElem.Element("Telefon").Value
            VorschauTageGeburtstag = Xml.XmlConvert.ToInt32(pXElem.Element("VorschauTageGeburtstag").Value)
            Kunde = New Kunde
            Kunde.FromXElem(pXElem.Element("Kunde"))
        End Sub
    End Class

End Namespace
