' Resets the controls of a ProjektFilter, either fully or only its text, date and list fields.
' When the reset would lose an open-state search tied to one employee, it switches the sort to
' deadline-by-employee. _FilterSelektion reads the current state and employee, calls
' ProjektFilterSelectionReset, then reapplies them, so the reset has to run between the read and
' the restore.
Imports BaseDataAccess
Imports DataObjects
Imports SQL_DB_Interface

Namespace Classes
    Partial Public Class ProjektData

        ''' <summary>
        ''' Every option clears the date range, the search text, the updated-since field and the
        ''' three grouped lists. Only ClearAll also clears the two checkboxes, sets the six combo
        ''' boxes to index 0 and clears both month selections. ClearStateAndFristOnly therefore
        ''' leaves every combo box as it was.
        ''' </summary>
        Public Shared Sub ProjektFilterSelectionReset(pProjektFilter As ProjektFilter,
                           Optional pClearOption As EnumClearOption = EnumClearOption.ClearAll)

            pProjektFilter.ucLagerAuslagerungProjekt.BindGrpBy_Reset()

            pProjektFilter.tbDatumAngelegtVon.ClearValue()
            pProjektFilter.tbDatumAngelegtBis.ClearValue()
            pProjektFilter.tbSuchBegriff.ClearValue()
            pProjektFilter.tbUpdatedSince.ClearValue()
            pProjektFilter.ucListeMitarbeiter.BindGrpBy_Reset()
            pProjektFilter.ucListeMitarbeiterPrjLeiter.BindGrpBy_Reset()

            If pClearOption = EnumClearOption.ClearAll Then

                pProjektFilter.cbSucheInNotizen.ClearValue()
                pProjektFilter.cbSucheInProjektBez.ClearValue()

                pProjektFilter.cbAuftragsgruppierungSelected.SelectedIndex = 0
                pProjektFilter.cbProjektStateSelected.SelectedIndex = 0
                pProjektFilter.cbJahrSelected.SelectedIndex = 0
                pProjektFilter.cbJahrFristSelected.SelectedIndex = 0
                pProjektFilter.cbMonatSelected.ClearSelection()
                pProjektFilter.cbMonatFristSelected.ClearSelection()
                pProjektFilter.cbProjektTypFilterAuswahl.SelectedIndex = 0
                pProjektFilter.cbSortierungAuftragsliste.SelectedIndex = 0

            End If

        End Sub

        Private Shared Sub _FilterSelektion(pProjektFilter As ProjektFilter,
                            Optional pClearOption As EnumClearOption = EnumClearOption.ClearAll,
                            Optional pIsStartup As Boolean = False)

            ' Read before the reset, because ClearAll sets this combo box to index 0. The index is
            ' taken as an EnumPrjState by position, so index 1 means Offen.
            Dim CurrentProjektStateSelected As EnumPrjState = pProjektFilter.cbProjektStateSelected.SelectedIndex
            Dim CurrentMitarbeiterSelected As String = pProjektFilter.ucListeMitarbeiter.lbBindAble.SelectedValue

            ProjektFilterSelectionReset(pProjektFilter, pClearOption)

            With pProjektFilter
                ' The sort index tested here is the one left after the reset, which under ClearAll
                ' is index 0. When it is FristAsc or FristDesc, the sort becomes FristPrioMitarb
                ' and the employee selected before the reset is selected again.
                If CurrentProjektStateSelected = EnumPrjState.Offen AndAlso Not IsNothing(CurrentMitarbeiterSelected) AndAlso
                    (.cbSortierungAuftragsliste.SelectedIndex = EnumSortierung.FristAsc OrElse .cbSortierungAuftragsliste.SelectedIndex = EnumSortierung.FristDesc) Then
                    .cbSortierungAuftragsliste.SelectedIndex = EnumSortierung.FristPrioMitarb
                    .ucListeMitarbeiter.lbBindAble.SelectedValue = CurrentMitarbeiterSelected
                End If
            End With

        End Sub

    End Class
End Namespace
