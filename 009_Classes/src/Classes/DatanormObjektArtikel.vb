' Holds one parsed Datanorm article with the prices and discount data the writer reads. NettoPreis
' and BruttoPreis are nullable, so a missing price can be told apart from 0. LieferantNr and
' DatanormKz are read from AppSettings on each access rather than stored per object.
Imports Interfaces

Namespace Classes
Public Class DatanormObjektArtikel
    Implements IDatanormObjekt

    Public Property AktionInDb As String Implements IDatanormObjekt.AktionInDb
    Public Property Zeilenart As String Implements IDatanormObjekt.Zeilenart

    Public Property ArtikelNr As String
    Public Property Langtext As String
    Public Property Kurztext As String
    Public Property NettoPreis As Double?
    Public Property BruttoPreis As Double?
    Public Property StreckenPreis As Double
    Public Property Rabatt As Double
    Public Property RabattGruppe As String
    Public Property RabattKZ As Integer
    Public ReadOnly Property ObjektArt As String Implements IDatanormObjekt.ObjektArt
        Get
            Return "Artikel"
        End Get
    End Property

    Public ReadOnly Property DatanormKz As String Implements IDatanormObjekt.DatanormKz
        Get
            Return AppSettings.DatanormKz
        End Get
    End Property

    Public ReadOnly Property LieferantNr As String Implements IDatanormObjekt.LieferantNr
        Get
            Return AppSettings.LieferantNr
        End Get
    End Property

End Class
End Namespace
