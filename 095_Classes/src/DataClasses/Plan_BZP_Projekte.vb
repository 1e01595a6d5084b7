' Carries the values of one project record as plain auto-implemented properties, with the database
' and table names given as constants; it holds data only and has no behaviour.
Namespace DataClasses

Public Class Plan_BZP_Projekte

    ''' <summary>
    ''' Constants are shared by nature, so other code can name the database and table without
    ''' creating an instance.
    ''' </summary>
    Public Const DBNAME = "Plan"
    Public Const TABLENAME = "BZP_Projekte"

    Public Property PrjNr() As String
    Public Property PrjBezeichnung() As String
    Public Property PrjBeginn() As Date
    Public Property Kunde() As String
    Public Property Suchbegriff() As String
    Public Property Telefon() As String
    Public Property Aktiviert() As Boolean
    Public Property Reparatur() As Boolean
    Public Property BauleiterPersNr() As String
    Public Property PrjEndeKalk() As Date
    Public Property PrjEndeFix() As Date
    Public Property KundenNr() As String
    Public Property LKZ() As String
    Public Property PLZ() As String
    Public Property Synchronisierung() As Boolean
    Public Property Sonderfall() As Integer
    Public Property InAktivGültigAb() As Date
    Public Property NachtragSchlüssel() As String
    Public Property StundenImport() As Double

End Class

End Namespace
