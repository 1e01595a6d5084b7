' Holds one Datanorm long text with its number for the text table. ObjektArt is fixed as Langtext,
' while DatanormKz and LieferantNr come from AppSettings on each access rather than from the
' parsed line.
Imports Interfaces

Namespace Classes
Public Class DatanormObjektLangtext
    Implements IDatanormObjekt

    Public Property AktionInDb As String Implements IDatanormObjekt.AktionInDb
    Public Property Zeilenart As String Implements IDatanormObjekt.Zeilenart

    Public Property LangTextNummer As String
    Public Property Langtext As String
    Public ReadOnly Property ObjektArt As String Implements IDatanormObjekt.ObjektArt
        Get
            Return "Langtext"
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
