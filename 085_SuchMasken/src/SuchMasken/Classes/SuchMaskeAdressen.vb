' Shows the address search dialog and turns the addresses the user picks into a
' semicolon-separated string of codes. AdressSuche builds the view models, shows the dialog and
' formats the result. Errors are not thrown to the caller: they go into _LastError and the method
' returns an empty string. InitFieldInfosBySucheIni is marked obsolete. It can reconfigure the
' same kind of view model from a per-user INI file, turning on visible columns and setting a sort
' column.
Namespace SuchMasken.Classes
Public Class SuchMaskeAdressen
    Inherits SuchMaskeBase

    Sub New(pEinstellungen As SuchMaskenEinstellungen)
        MyBase.New(pEinstellungen)
    End Sub
    ''' <summary>
    ''' Returns one code per selected address, built as AdressgruppeKuerzel followed by KundenNr.
    ''' When pbolAnsprechpartnerSuche is set, each code gets a contact record number. The caller
    ''' must check _LastError to tell a failure apart from an empty selection, because both return
    ''' an empty string.
    ''' </summary>
    Public Function AdressSuche(
                                                 ByVal penuSettingsDB As EnumSettingsDB,
                                                 ByVal pstrDatenbanken As String,
                                                 ByVal pstrTitle As String,
                                                 ByVal pbolMutliSelection As Boolean,
                                                 ByVal pstrSuchbegriff As String,
                                                 ByVal pstrInfotext As String,
                                                 ByVal pintBenutzerNr As Integer,
                                                 pbolAnsprechpartnerSuche As Boolean,
                                                 Optional pintHwndParent As Integer = 0) As String

        ' Cleared first so that a message left by an earlier call is not mistaken for a failure of
        ' this one.
        _LastError = ""

        Try

            Dim dbUserSettings As New Common.VB.Classes.UserDBSettings(DA, GetDBName(penuSettingsDB), ComputerUser)

            ' The extended view model wraps the plain address search view model that is configured
            ' below. pstrDatenbanken is passed through to it unchanged.
            Dim adresseSuchenESViewModel As New ViewModels.AdressSucheErweitertViewModel(DA, dbUserSettings, "SuchModul_AdressenSuchen", pstrDatenbanken)
            adresseSuchenESViewModel.AnsprechpartnerSuche = pbolAnsprechpartnerSuche

            Dim adresseSuchenVM As ViewModels.AdressSucheViewModel = adresseSuchenESViewModel.AdressSucheVM
            ' Multi-selection maps to Extended mode, so the user can pick several rows; otherwise
            ' only a single row can be picked.
            adresseSuchenVM.FindListVM.SelectionMode = If(pbolMutliSelection, System.Windows.Controls.SelectionMode.Extended, System.Windows.Controls.SelectionMode.Single)
            adresseSuchenVM.FindListVM.DisplayGrouping = True
            adresseSuchenVM.FindListVM.DisplayHighlighting = True
            adresseSuchenVM.FindListVM.HighlightingEnabled = True
            adresseSuchenVM.FindListVM.SearchAsYouType = True

            ' An empty string and Nothing are both stored as Nothing, so the two inputs behave the
            ' same way.
            adresseSuchenVM.FindListVM.SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff)
            adresseSuchenVM.FindListVM.Title = pstrTitle

            ' Items are loaded before the dialog is shown, so the list is already filled with the
            ' configured title and search term when it opens.
            adresseSuchenVM.LoadItems()

            Dim erg As List(Of Object) = ShowSuchMaske(pintHwndParent, adresseSuchenESViewModel, pstrInfotext, Einstellungen.TelerikTheme, pintBenutzerNr, _LastError)
            ' The dialog call reports problems through _LastError. When it is set, no partial
            ' result is built.
            If (Not String.IsNullOrEmpty(_LastError)) Then Return String.Empty

            ' OfType keeps only Adresse instances and drops other objects as well as Nothing
            ' entries.
            Dim ret As List(Of Adresse) = erg.OfType(Of Adresse).ToList()

            Dim ergList As List(Of String)

            If pbolAnsprechpartnerSuche Then
                ' Each address yields one entry per contact, written as code, a comma and the
                ' contact's RecordNr. For example, group K, customer 1001, with contacts 5 and 7
                ' gives "K1001,5" and "K1001,7". An address with no contacts, or with a Nothing
                ' list, is paired with a newly created Ansprechpartner, so it still appears once.
                ergList = ret.SelectMany(Function(a) If(IsNothing(a.Ansprechpartner) OrElse a.Ansprechpartner.Count <= 0, New List(Of Ansprechpartner)({New Ansprechpartner}), a.Ansprechpartner), Function(a, ap) a.AdressgruppeKuerzel & a.KundenNr & "," & ap.RecordNr.ToString).ToList
            Else
                ergList = ret.Select(Function(a) a.AdressgruppeKuerzel & a.KundenNr).ToList
            End If

            ' Entries are joined with ";", for example "K1001,5;K1001,7". With no selection the
            ' result is an empty string.
            Return String.Join(";", ergList)

        Catch ex As Exception
            ' The error text is kept in _LastError rather than rethrown, so callers see only an
            ' empty string.
            _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Applies a per-user INI file to the column setup of an address search. If the file does not
    ''' exist, nothing changes, not even the field list handed to the find list. The data context
    ''' must really be an AdressSucheErweitertViewModel, because it is converted to that type
    ''' without a check. Display flags are only ever switched on here, never off.
    ''' </summary>
    <Obsolete> _
    Protected Sub InitFieldInfosBySucheIni(
        pDataContext As Common.VB.UserControls.FindListUserControl.IFindListViewModel,
        pintBenutzerNr As Integer
    )

        Dim adresseSuchenESVM As ViewModels.AdressSucheErweitertViewModel = pDataContext
        Dim fieldInfos As AdresseFieldInfos = adresseSuchenESVM.AdressSucheVM.AdresseFieldInfos

        Dim sucheIni As SucheIni = New SucheIni(pintBenutzerNr)
        If (System.IO.File.Exists(sucheIni.IniFilePath)) Then

            ' All filters are reset before the INI flags are applied, so no filter from earlier
            ' settings survives.
            fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.IsFilterActive = False
                End Sub)

            If (sucheIni.AdressenNrSuchen) Then
                fieldInfos.KundenNrAnzeigen = True
            End If
            If (sucheIni.AdressenNrSortieren) Then
                ' Every sort block rewrites SortDirection on every field: the named field becomes
                ' Ascending and all others become Nothing. If several sort flags are set, the last
                ' one checked wins. For example, with both Name1 and Ort set, only Ort stays
                ' sorted.
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "KundenNr", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenName1Suchen) Then
                fieldInfos.Name1Anzeigen = True
            End If
            If (sucheIni.AdressenName1Sortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Name1", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenName2Suchen) Then
                fieldInfos.Name2Anzeigen = True
            End If
            If (sucheIni.AdressenName2Sortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Name2", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenName3Suchen) Then
                fieldInfos.Name3Anzeigen = True
            End If
            If (sucheIni.AdressenName3Sortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Name3", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenName4Suchen) Then
                fieldInfos.Name4Anzeigen = True
            End If
            If (sucheIni.AdressenName4Sortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Name4", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenStraßeSuchen) Then
                fieldInfos.StraßeAnzeigen = True
            End If
            If (sucheIni.AdressenStraßeSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Straße", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenPostfachSuchen) Then
                fieldInfos.PostfachAnzeigen = True
            End If
            If (sucheIni.AdressenPostfachSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Postfach", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenNKZSuchen) Then
                fieldInfos.NKZAnzeigen = True
            End If
            If (sucheIni.AdressenNKZSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "NKZ", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenPLZSuchen) Then
                fieldInfos.PLZ1Anzeigen = True
            End If
            If (sucheIni.AdressenPLZSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "PLZ1", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenOrtSuchen) Then
                fieldInfos.OrtAnzeigen = True
            End If
            If (sucheIni.AdressenOrtSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Ort", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenTelefonSuchen) Then
                fieldInfos.Telefon1Anzeigen = True
            End If
            If (sucheIni.AdressenTelefonSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Telefon1", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenFaxSuchen) Then
                fieldInfos.TelefaxAnzeigen = True
            End If
            If (sucheIni.AdressenFaxSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Telefax", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenBrancheSuchen) Then
                fieldInfos.BrancheAnzeigen = True
            End If
            If (sucheIni.AdressenBrancheSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Branche", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If
            If (sucheIni.AdressenNotizenSuchen) Then
                fieldInfos.NotizenAnzeigen = True
            End If
            If (sucheIni.AdressenNotizenSortieren) Then
                fieldInfos.FieldInfos.ForEach(
                Sub(fi)
                    fi.SortDirection = If(fi.FieldName = "Notizen", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?))
                End Sub)
            End If

            ' The adjusted field list is handed to the find list only at the end, after all flags
            ' have been applied.
            adresseSuchenESVM.AdressSucheVM.FindListVM.FieldInfos = adresseSuchenESVM.AdressSucheVM.AdresseFieldInfos.FieldInfos

        End If

    End Sub

End Class
End Namespace
