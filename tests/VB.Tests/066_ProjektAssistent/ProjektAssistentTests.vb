Imports MeldaRo.Entities
Imports ProjektAssistent.Classes
Imports ProjektAssistent.ViewModels
Imports Xunit

Namespace ProjektAssistentPositionen

    ''' <summary>
    ''' 066's job without its window: positions dropped into the list of new positions (at the drop target, or at the
    ''' end without one), then the confirm's XML for the caller (ProjektAssistentXML, the fields of MainWindowViewModel's
    ''' projection).
    ''' </summary>
    Public Class ProjektAssistentTests

        ' a service picked from the list, made a position as the drop's converter does (IValueConverter can't load under Mono)
        Private Shared Function PosVM(pstrNr As String, pstrBez As String, pdblSoll As Double) As ProjektPositionViewModel
            Dim vmPos As New ProjektPositionViewModel(New ProjektPosition)
            vmPos.Model.LeistungZuweisen(New Leistung With {.LeistNr = pstrNr, .Kurztext = pstrBez, .Mengeneinheit = "m",
                                         .MatKalk = New MatKalk, .FremdKalk = New FremdKalk, .LohnKalk = New LohnKalk})
            vmPos.Model.SollMenge = pdblSoll
            Return vmPos
        End Function

        <Fact>
        Public Sub GewaehltePositionen_AlsXMLFuerDenAufrufer()
            Dim vmNeu As New ProjektPositionCollectionViewModel(False, Nothing, True)
            vmNeu.DropTargetEinfuegen(7)
            ' dropped on the target (as the view finds it), then one more before the second
            vmNeu.ProjektPositionenVMsEinfuegen(New List(Of ProjektPositionViewModel) From {PosVM("L-100", "Dachrinne", 12.5), PosVM("L-300", "Schneefang", 4)}, vmNeu.ProjektPositionen.IndexOf(vmNeu.DropTarget))
            vmNeu.ProjektPositionenVMsEinfuegen(New List(Of ProjektPositionViewModel) From {PosVM("L-200", "Fallrohr", 3)}, 1)

            Dim strXML = ProjektAssistentXML.CreateXMLText(vmNeu.ProjektPositionen.Where(Function(vm) Not vm.IsDropTarget).Select(
                Function(vm) New Dictionary(Of String, Object) From {{"PosArt", vm.Model.PosArt}, {"Nr", vm.Model.Nr}, {"Bez", vm.Model.Bezeichnung},
                                                                     {"SollMenge", vm.Model.SollMenge}, {"IstMenge", vm.Model.IstMenge}}).ToList)

            Dim lisPos = XDocument.Parse(strXML).Root.Elements("Pos").ToList
            Assert.Equal({"L-100", "L-200", "L-300"}, lisPos.Select(Function(p) p.Element("Nr").Value))
            Assert.Equal("L", lisPos(1).Element("PosArt").Value)
            Assert.Equal("Fallrohr", lisPos(1).Element("Bez").Value)
            Assert.Equal(12.5, Double.Parse(lisPos(0).Element("SollMenge").Value, Globalization.CultureInfo.InvariantCulture))
        End Sub

        <Fact>
        Public Sub ArtikelOhneReihenfolge_WerdenGeladen()
            Dim vmArtikel As New ArtikelCollectionViewModel(New List(Of Artikel) From {New Artikel With {.ArtikelNr = "A-2"}, New Artikel With {.ArtikelNr = "A-1"}}, False)
            Assert.Equal({"A-1", "A-2"}, vmArtikel.Artikel.Select(Function(vm) vm.Model.ArtikelNr))
        End Sub

        <Fact>
        Public Sub LeistungenOhneReihenfolge_WerdenGeladen()
            Dim vmLeistungen As New LeistungCollectionViewModel(New List(Of Leistung) From {New Leistung With {.LeistNr = "L-2"}, New Leistung With {.LeistNr = "L-1"}}, False, Nothing)
            Assert.Equal({"L-1", "L-2"}, vmLeistungen.Leistungen.Select(Function(vm) vm.Model.LeistNr))
        End Sub
    End Class
End Namespace
