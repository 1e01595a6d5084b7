' Represents one reminder: a dated task with title, description, employee, activity number, repair
' flag and the project it belongs to, read from XML. The project appears twice, as the plain
' ProjektNr string and as a full Projekt object from a nested element, and the two are read
' independently. Erinnerungen builds one instance per child element.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Erinnerung
        Private MyDatum As Date
        Private MyTitel As String = ""
        Private MyTaetigkeit As String = ""
        Private MyMitarbeiter As String = ""
        Private MyProjekt As Projekt
        Private MyTatNr As Long
        ''' <summary>
        ''' Unlike the string fields above, this starts as Nothing until it is set.
        ''' </summary>
        Private MyProjektNr As String
        Private MyReparatur As Boolean

        Public Property Datum As Date
            Get
                Return MyDatum
            End Get
            Set(ByVal value As Date)
                MyDatum = value
            End Set
        End Property
        Public Property Titel As String
            Get
                Return MyTitel
            End Get
            Set(ByVal value As String)
                MyTitel = value
            End Set
        End Property
        Public Property Taetigkeit As String
            Get
                Return MyTaetigkeit
            End Get
            Set(ByVal value As String)
                MyTaetigkeit = value
            End Set
        End Property
        Public Property Mitarbeiter As String
            Get
                Return MyMitarbeiter
            End Get
            Set(ByVal value As String)
                MyMitarbeiter = value
            End Set
        End Property

        Public Property ErinnerungProjekt As Projekt
            Get
                Return MyProjekt
            End Get
            Set(ByVal value As Projekt)
                MyProjekt = value
            End Set
        End Property

        Public Property TatNr As Long
            Get
                Return MyTatNr
            End Get
            Set(ByVal value As Long)
                MyTatNr = value
            End Set
        End Property

        Public Property ProjektNr As String
            Get
                Return MyProjektNr
            End Get
            Set(ByVal value As String)
                MyProjektNr = value
            End Set
        End Property

        Public Property Reparatur As Boolean
            Get
                Return MyReparatur
            End Get
            Set(ByVal value As Boolean)
                MyReparatur = value
            End Set
        End Property

        ''' <summary>
        ''' The description argument pBezeichnung is stored in Taetigkeit, and ProjektNr, TatNr,
        ''' Reparatur and the project stay at their defaults.
        ''' </summary>
        Public Sub New(ByVal pDatum As Date,
                       ByVal pTitel As String,
                       ByVal pBezeichnung As String,
                       ByVal pMitarbeiter As String)
            Datum = pDatum
            Titel = pTitel
            Taetigkeit = pBezeichnung
            Mitarbeiter = pMitarbeiter
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Each named child element must be present, since reading Value on a missing one throws.
        ''' TatNr is read as a 64-bit number and Reparatur via XmlConvert.ToBoolean, which accepts
        ''' true, false, 1 and 0. The date keeps Unspecified kind.
        ''' </summary>
        Public Sub FromXElem(pXElem As XElement)
            Datum = Xml.XmlConvert.ToDateTime(pXElem.Element("Datum").Value, Xml.XmlDateTimeSerializationMode.Unspecified)
            Mitarbeiter = pXElem.Element("Mitarbeiter").Value
            ProjektNr = pXElem.Element("ProjektNr").Value
            Reparatur = Xml.XmlConvert.ToBoolean(pXElem.Element("Reparatur").Value)
            Taetigkeit = pXElem.Element("Taetigkeit").Value
            TatNr = Xml.XmlConvert.ToInt64(pXElem.Element("TatNr").Value)
            Titel = pXElem.Element("Titel").Value
            ' A new Projekt replaces any earlier one on each call and is filled from the nested
            ' ErinnerungProjekt element.
            ErinnerungProjekt = New Projekt
            ErinnerungProjekt.FromXElem(pXElem.Element("ErinnerungProjekt"))
        End Sub
    End Class

End Namespace
