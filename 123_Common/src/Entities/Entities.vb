Namespace Entities

    ''' <summary>
    ''' The supplier booking of OP_BuchungenLieferanten: the class of Classes.Data.Entities (Klassen.vb, built in
    ''' Common.VB) under the name this library and its callers use.
    ''' </summary>
    Public Class BuchungenLieferanten
        Inherits Global.Classes.Data.Entities.BuchungenLieferanten
    End Class

    ''' <summary>
    ''' Post-calculation row of Nachka_Fremdleistung: a third-party service booked to a project.
    ''' </summary>
    Public Class Fremdleistung
        Public Property RecordNr As Integer
        Public Property Datum As Date?
        Public Property PrjNr As String
        Public Property Subunternehmer As String
        Public Property RechnungNr As String
        Public Property RechnungBetrag As Double
        Public Property Notizen As String
        Public Property Titel As String
        Public Property PosNr As String
        Public Property PrjRecNr As Integer
        Public Property Reparatur As Boolean
        Public Property ImpoFIBU As Boolean
        Public Property ArchivDMSGUID As String
        Public Property PosNrNeu As String
        Public Property OPLieferantenBuchungsNr As Integer
    End Class

    ''' <summary>
    ''' Post-calculation row of Nachka_Materialwerte: material booked to a project.
    ''' </summary>
    Public Class Materialwerte
        Public Property RecordNr As Integer
        Public Property Datum As Date?
        Public Property PrjNr As String
        Public Property Nr As String
        Public Property PosArt As String
        Public Property Langtext As String
        Public Property VK As Double
        Public Property Rabatt As Double
        Public Property EK As Double
        Public Property Menge As Double
        Public Property MengenEinheit As String
        Public Property Summe As Double
        Public Property ImpoFIBU As Boolean
        Public Property Titel As String
        Public Property PosNr As String
        Public Property PrjRecNr As Integer
        Public Property ImportDatum As String
        Public Property ImportFirma As Integer
        Public Property Reparatur As Boolean
        Public Property Preiseinheit As Integer
        Public Property Rapport As Boolean
        Public Property ArchivDMSGUID As String
        Public Property PosNrNeu As String
        Public Property OPLieferantenBuchungsNr As Integer
    End Class

End Namespace
