' Shows the document search dialog and returns the project numbers of the chosen documents as a
' semicolon-separated string. It follows the same pattern as the address search: configure the
' view model, load the items, show the dialog, then format the selection. Failures are recorded in
' _LastError and produce an empty string.
Namespace SuchMasken.Classes
Public Class SuchMaskeDokumente
    Inherits SuchMaskeBase

    Sub New(pEinstellungen As SuchMaskenEinstellungen)
        MyBase.New(pEinstellungen)
    End Sub

    Public Function DokumentSuche(
                                                 ByVal penuSettingsDB As EnumSettingsDB,
                                                 ByVal pstrTitle As String,
                                                 ByVal pbolMutliSelection As Boolean,
                                                 ByVal pstrSuchbegriff As String,
                                                 ByVal pstrInfotext As String,
                                                 Optional pintHwndParent As Integer = 0
                                           ) As String

        ' Cleared so that a message from a previous call does not trigger the early return below.
        _LastError = ""

        Try

            Dim dbUserSettings As New Common.VB.Classes.UserDBSettings(DA, GetDBName(penuSettingsDB), ComputerUser)

            Dim dokumentSuchenESVM As New ViewModels.DokumentSucheErweitertViewModel(DA, dbUserSettings, "SuchModul_DokumenteSuchen")

            Dim dokumentSuchenVM As ViewModels.DokumentSucheViewModel = dokumentSuchenESVM.DokumentSucheVM
            dokumentSuchenVM.FindListVM.SelectionMode = If(pbolMutliSelection, System.Windows.Controls.SelectionMode.Extended, System.Windows.Controls.SelectionMode.Single)
            ' Grouping is off, and search-as-you-type is both disabled and hidden from the user,
            ' unlike the address search.
            dokumentSuchenVM.FindListVM.DisplayGrouping = False
            dokumentSuchenVM.FindListVM.DisplayHighlighting = True
            dokumentSuchenVM.FindListVM.HighlightingEnabled = True
            dokumentSuchenVM.FindListVM.DisplaySearchAsYouType = False
            dokumentSuchenVM.FindListVM.SearchAsYouType = False
            dokumentSuchenVM.FindListVM.SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff)
            dokumentSuchenVM.FindListVM.Title = pstrTitle

            dokumentSuchenVM.LoadItems()

            ' The user number is fixed at 0 here, whereas the address search passes the caller's
            ' number.
            Dim erg As List(Of Object) = ShowSuchMaske(pintHwndParent, dokumentSuchenESVM, pstrInfotext, Einstellungen.TelerikTheme, 0, _LastError)
            If (Not String.IsNullOrEmpty(_LastError)) Then Return String.Empty

            ' Only Dokument objects are kept from the dialog result; other objects and Nothing
            ' entries are dropped.
            Dim ret As List(Of Dokument) = erg.OfType(Of Dokument).ToList()

            ' Each document becomes "P" plus its PrjNr. For example, PrjNr 42 and 57 give
            ' "P42;P57" after the join. Two documents with the same PrjNr produce duplicate
            ' entries.
            Dim ergList As List(Of String) = ret.Select(Function(d) "P" & d.PrjNr).ToList

            Return String.Join(";", ergList)

        Catch ex As Exception
            _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
            Return String.Empty
        End Try

    End Function

End Class
End Namespace
