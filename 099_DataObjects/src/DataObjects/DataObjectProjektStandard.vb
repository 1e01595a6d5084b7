' Plain record for a standard project entry, keyed by StdPrjIndex and held in
' AppSettings.ProjektListStandard.
Namespace DataObjects
Public Class DataObjectProjektStandard
    Public Property [StdPrjIndex] As Integer
    Public Property Bezeichnung As String
    Public Property KurzBezeichnung As String
    Public Property GültigMitarbeiter As Boolean
    Public Property GültigFahrzeugGerät As Boolean
    Public Property Fix As Boolean
End Class
End Namespace
