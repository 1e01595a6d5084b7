' Carries the protocol search criteria from ProtokollViewModel.StartSearch to the ProjektData
' queries. A Nothing FM_Index or AuftragKeys leaves that criterion unapplied.
Namespace Classes
    Public Class ProtokollFilter
        Public Property Auftrag As String
        Public Property AuftragKeys As List(Of String)
        Public Property DatumBis As Date?
        Public Property DatumVon As Date?
        Public Property FM_Index As Integer?
        Public Property GeräteZustand As EnumGeräteZustandsFilter
        Public Property GerätSuchbegriff As String
        Public Property MitarbNr As String
        Public Property ZeitKriterium As EnumProtokollZeitKriterium
    End Class
End Namespace
