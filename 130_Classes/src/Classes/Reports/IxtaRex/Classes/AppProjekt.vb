' Holds one project with its title, remark, contact address, site and status, all as strings that
' start empty, and fills itself from an XML element. The two address properties format the contact
' fields for display and leave out any field that is empty. AppProjekte creates one instance per
' child element and calls FromXElem on it.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class AppProjekt
        ''' <summary>
        ''' Every backing field starts as an empty string, so the Length checks in Adresse and
        ''' AdresseEinzeilig work on a new instance before any value is set.
        ''' </summary>
        Private MyPrjNr As String = ""
        Private MyBezeichnung As String = ""
        Private MyBemerkung As String = ""

        Private MyName As String = ""
        Private MyStrasse As String = ""
        Private MyPLZ As String = ""
        Private MyOrt As String = ""
        Private MyTelefon As String = ""
        Private MyMobil As String = ""

        Private MyBaustelle As String = ""
        Private MyStatus As String = ""

        ''' <summary>
        ''' Sets only number, title and remark; the address, site and status stay empty, as for the
        ''' loading placeholder that AppProjekte.Clear creates.
        ''' </summary>
        Public Sub New(ByVal PrjNr As String, ByVal PrjBezeichnung As String, ByVal PrjBemerk As String)
            ProjektNr = PrjNr
            Bezeichnung = PrjBezeichnung
            Bemerkung = PrjBemerk
        End Sub

        Public Sub New()
        End Sub

        Public Property ProjektNr As String
            Get
                Return MyPrjNr
            End Get
            Set(ByVal value As String)
                MyPrjNr = value
            End Set
        End Property
        Public Property Bezeichnung As String
            Get
                Return MyBezeichnung
            End Get
            Set(ByVal value As String)
                MyBezeichnung = value
            End Set
        End Property
        Public Property Bemerkung As String
            Get
                Return MyBemerkung
            End Get
            Set(ByVal value As String)
                MyBemerkung = value
            End Set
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
                Return MyTelefon
            End Get
            Set(ByVal value As String)
                MyTelefon = value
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
        Public Property Baustelle As String
            Get
                Return MyBaustelle
            End Get
            Set(ByVal value As String)
                MyBaustelle = value
            End Set
        End Property
        Public Property Status As String
            Get
                Return MyStatus
            End Get
            Set(ByVal value As String)
                MyStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a multi-line block: name, street, then PLZ and Ort joined by a space on one line,
        ''' then phone and mobile with labels, and each line including the last ends in CrLf. The
        ''' phone needs at least two characters to appear. Example: Name "A", PLZ "123", Ort "B",
        ''' Telefon "5" gives "A" CrLf "123 B" CrLf.
        ''' </summary>
        Public ReadOnly Property Adresse As String
            Get
                Dim re As String = ""
                If Name.Length > 0 Then re &= Name & vbCrLf
                If Strasse.Length > 0 Then re &= Strasse & vbCrLf
                If PLZ.Length > 0 Then re &= PLZ & " "
                If Ort.Length > 0 Then re &= Ort & vbCrLf
                If Telefon.Length > 1 Then re &= "Tel: " & Telefon & vbCrLf
                If Mobil.Length > 0 Then re &= "Mobil: " & Mobil & vbCrLf
                Return re
            End Get
        End Property

        ''' <summary>
        ''' Uses the same fields as Adresse minus the phones, on one line with ", " after name and
        ''' street. Example: Name "A", Strasse "S", PLZ "1", Ort "" gives "A, S, 1 " with the
        ''' trailing space kept.
        ''' </summary>
        Public ReadOnly Property AdresseEinzeilig As String
            Get
                Dim re As String = ""
                If Name.Length > 0 Then re &= Name & ", "
                If Strasse.Length > 0 Then re &= Strasse & ", "
                If PLZ.Length > 0 Then re &= PLZ & " "
                If Ort.Length > 0 Then re &= Ort
                Return re
            End Get
        End Property

        ''' <summary>
        ''' Reads each value from the child element of the same name, so element order in the XML
        ''' does not matter. Every listed child must be present, since Element returns Nothing for a
        ''' missing one and reading its Value then throws.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            Baustelle = pXElem.Element("Baustelle").Value
            Bemerkung = pXElem.Element("Bemerkung").Value
            Bezeichnung = pXElem.Element("Bezeichnung").Value
            Mobil = pXElem.Element("Mobil").Value
            Name = pXElem.Element("Name").Value
            Ort = pXElem.Element("Ort").Value
            PLZ = pXElem.Element("PLZ").Value
            ProjektNr = pXElem.Element("ProjektNr").Value
            Status = pXElem.Element("Status").Value
            Strasse = pXElem.Element("Strasse").Value
            Telefon = pXElem.Element("Telefon").Value
        End Sub
    End Class

End Namespace
