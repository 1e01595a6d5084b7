' Picks a row style for grid rows bound to LieferantenBuchungViewModel items by checkout state: a
' local checkout wins over an external one, and rows with no checkout, or with neither flag set,
' get no style.
Imports System.Windows
Imports System.Windows.Controls

Namespace Classes
  Public Class RechPruefRowStyleSelector
    Inherits StyleSelector

    Public Property ExternalCheckoutRowStyle As Style
    Public Property LocalCheckoutRowStyle As Style

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
      Dim Ret As Style
      ' Any failure, such as an item of another type making the CType cast throw, is logged and
      ' yields no style instead of propagating into the grid.
      Try
        Dim vm As ViewModels.LieferantenBuchungViewModel = CType(item, ViewModels.LieferantenBuchungViewModel)
        If Not IsNothing(vm.DokumentCheckout) Then
          If vm.IstDokumentLokalAusgecheckt Then
            Return LocalCheckoutRowStyle
          ElseIf vm.IstDokumentExternAusgecheckt Then
            Return ExternalCheckoutRowStyle
          End If
        End If
        Ret = Nothing
      Catch ex As Exception
        Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        Ret = Nothing
      End Try
      Return Ret
    End Function

  End Class

End Namespace
