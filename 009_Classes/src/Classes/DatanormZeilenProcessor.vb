' Turns parsed lines into import objects in two passes. First, article entries from P lines are
' grouped by article number and merged; then T lines are grouped by long-text number and joined.
' Other line kinds are dropped, and all articles come before all long texts in the result.
Imports Interfaces
Imports Common.VB.Classes

Namespace Classes
Public Class DatanormZeilenProcessor

	Public Shared Function DatanormZeilenVerarbeiten(plisDatanormZeilen As List(Of IDatanormZeile)) As List(Of IDatanormObjekt)
		Dim lisObjekte As New List(Of IDatanormObjekt)

		' Flattening across P lines puts entries for one article from several lines into one
		' group. For example, a gross-price entry and a net-price entry for article X become one
		' object with both prices.
		Dim lisArtikelZeilen As List(Of DatanormZeilePSatzArtikel) = plisDatanormZeilen.OfType(Of DatanormZeilePSatz).SelectMany(Function(z) z.Artikel).ToList
		For Each lisZeilen In lisArtikelZeilen.GroupBy(Function(a) a.ArtikelNr)
			Dim objArtikel As IDatanormObjekt = DatanormZeilenProcessor.PSatzZeilenTrennen(lisZeilen)
			lisObjekte.Add(objArtikel)
		Next

		' GroupBy keeps first-appearance order, so this string sort decides the order of the long
		' texts.
		Dim lisLangtextZIllen As List(Of DatanormZeileTSatz) = plisDatanormZeilen.OfType(Of DatanormZeileTSatz).OrderBy(Function(x) x.Langtextnummer).ToList
		For Each lisZeilen In lisLangtextZIllen.GroupBy(Function(a) a.Langtextnummer)
			Dim objLangtext As IDatanormObjekt = DatanormZeilenProcessor.TSatzZeilenZusammensetzen(lisZeilen)
			lisObjekte.Add(objLangtext)
		Next

		Return lisObjekte
	End Function

	Public Shared Function PSatzZeilenTrennen(pArtikel As IEnumerable(Of DatanormZeilePSatzArtikel)) As IDatanormObjekt
		Dim objArtikel As New DatanormObjektArtikel

		' The flag, line kind and number come from the group's first entry. Only A and L set
		' AktionInDb; N and any other flag leave it as constructed.
		Select Case pArtikel.First().Zeile.VerarbeitungsKz
			Case "N"
			Case "A"
				objArtikel.AktionInDb = "UPDATE"
			Case "L"
				objArtikel.AktionInDb = "DELETE"
		End Select
		objArtikel.Zeilenart = pArtikel.First().Zeile.ZeilenArt
		objArtikel.ArtikelNr = pArtikel.First().ArtikelNr

		' For each price kind, the first entry carrying it wins; a missing kind leaves that price
		' unset.
		Dim objArtikelMitPreis As DatanormZeilePSatzArtikel = pArtikel.FirstOrDefault(Function(a) a.PreisKz = PreisKz.Bruttopreis)
		If IsNothing(objArtikelMitPreis) = False Then objArtikel.BruttoPreis = objArtikelMitPreis.Preis

		objArtikelMitPreis = pArtikel.FirstOrDefault(Function(a) a.PreisKz = PreisKz.Nettopreis)
		If IsNothing(objArtikelMitPreis) = False Then objArtikel.NettoPreis = objArtikelMitPreis.Preis

		objArtikelMitPreis = pArtikel.FirstOrDefault(Function(a) a.PreisKz = PreisKz.Streckenpreis)
		If IsNothing(objArtikelMitPreis) = False Then objArtikel.StreckenPreis = objArtikelMitPreis.Preis.GetValueOrDefault(0)

		' Only the first discount of the group's first entry is used; discounts on later entries
		' are ignored.
		Dim objRabatt As DatanormZeilePSatzRabatt = pArtikel.FirstOrDefault()?.Rabatte?.FirstOrDefault
		If IsNothing(objRabatt) = False Then
			objArtikel.RabattGruppe = objRabatt.RabattGruppe
			objArtikel.Rabatt = objRabatt.Rabatt
			objArtikel.RabattKZ = CInt(objRabatt.RabattKz)
		End If

		Return objArtikel
	End Function

	Public Shared Function TSatzZeilenZusammensetzen(pLangtexte As IEnumerable(Of DatanormZeileTSatz)) As IDatanormObjekt
		Dim objLangtext As New DatanormObjektLangtext

		Select Case pLangtexte.First().VerarbeitungsKz
			Case "N"
				objLangtext.AktionInDb = "ADDNEW"
			Case "A"
				objLangtext.AktionInDb = "UPDATE"
			Case "L"
				objLangtext.AktionInDb = "DELETE"
		End Select
		objLangtext.Zeilenart = pLangtexte.First().ZeilenArt
		objLangtext.LangTextNummer = pLangtexte.First().Langtextnummer
		objLangtext.Langtext = String.Concat(pLangtexte.
											 OrderBy(Function(x) x.Zeilennummer).
											 Select(Function(z) z.Langtext).ToArray)

		Return objLangtext
	End Function
End Class
End Namespace
