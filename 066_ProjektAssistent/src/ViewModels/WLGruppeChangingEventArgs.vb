Imports MeldaRo.Entities

Namespace ViewModels
''' <summary>
''' Raised before the selected WL-Gruppe changes; Cancel keeps the current one.
''' </summary>
Public Class WLGruppeChangingEventArgs
  Inherits ComponentModel.CancelEventArgs

  Public Property NewItems As IEnumerable(Of WLGruppe)
End Class
End Namespace
