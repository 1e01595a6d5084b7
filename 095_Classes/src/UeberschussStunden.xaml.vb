' Window that shows the surplus hours from its grid rows, priced at a mean hourly rate. Once its
' content has rendered, it sums the Differenz of every row and writes the calculation into a
' label.
Imports System.Windows
Imports Classes.DataClasses
Imports Common.VB.Dialogs

Public Class UeberschussStunden

    ''' <summary>
    ''' Set this before the window renders; if it is left at 0, the computed amount is 0.
    ''' </summary>
    Public Property StundenVerrechnungssatzMittel As Double

    Private Sub UeberschussStunden_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try
            CalcUeberschussBetrag()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub CalcUeberschussBetrag()

        Try

            ' The grid's ItemsSource must already be a List(Of StdUeberschussBerechnung); anything
            ' else throws here and is shown by the Catch.
            Dim lohnartCollection As List(Of StdUeberschussBerechnung) = DirectCast(radgrdUeberschußStd.ItemsSource, List(Of StdUeberschussBerechnung))
            Dim sumUeberschuss As Double = Math.Round(lohnartCollection.Sum(Function(fc) fc.Differenz), 2)
            ' For example, a Differenz sum of 10.5 and a rate of 48.2 give "10.50 x 48.20 ... =
            ' 506.1 €", because the product is rounded but not formatted to two places.
            Me.lblUeberschuss.Content = "Überschuss-Berechnung: " & sumUeberschuss.ToString("0.00") & " x " & Me.StundenVerrechnungssatzMittel.ToString("0.00") & " (mittlerer Std.-Ver.-Satz) = " & Math.Round(sumUeberschuss * Me.StundenVerrechnungssatzMittel, 2).ToString & " €"

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
