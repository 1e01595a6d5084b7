' Map item for one address, holding text, key and status fields, a company flag and a Telerik map
' Location; the auto-properties raise no change notifications.
Imports Common.VB.Classes
Imports Telerik.Windows.Controls.Map

Namespace ViewModels
Public Class AdresseKarteViewModel
    Inherits PropertyChangedBase

    Property Adresse As String
    Property ArbAufRubrikGUID As String
    Property AuftragKey As String
    Property BearbStatus As String
    Property Bezeichnung As String
    Property Firma As Boolean
    Property KategoreCodexID As String
    Property Location As Location

End Class
End Namespace
