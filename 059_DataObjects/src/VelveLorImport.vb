' Imports one project or repair order from the VelveLor database into the local project list. The
' VelveLor selection list is loaded first, and a load error is reported and ends the import. The
' user then picks one entry in a single-selection find list whose columns are defined here. The
' local projects are searched for the same PrjNr and repair flag. A match may have its search term
' updated and its Arbeitsauftrag flag cleared, followed by a summary message; no match inserts the
' VelveLor entry as a new project.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs
Imports DataObjects
Imports PlanData
Imports Common.VB.UserControls.FindListUserControl
Imports Common.VB.Classes

Public Class VelveLorImport

    ''' <summary>
    ''' Lets the user pick one VelveLor project or repair order, then creates or updates the local
    ''' project. Returns "P" or "R" plus PrjNr. Returns an empty string on cancel, on error, or when
    ''' an existing project needed no change.
    ''' </summary>
    Public Shared Function ImportProjekt(pbolReparatur As Boolean) As String

        Try
            Dim strErrorTextVelveLor As String = ""

            ' Internal project number: "P" for VelveLor projects and "R" for VelveLor repairs
            Dim strInterneProjekNr As String = ""

            ' pbolReparatur decides whether repair orders or projects are listed. Any load error
            ' comes back in strErrorTextVelveLor, which is checked right after the call.
            Dim listProjekte = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektAuswahlVelveLor(pbolReparatur, strErrorTextVelveLor, "", True)

            If Not String.IsNullOrEmpty(strErrorTextVelveLor) Then
                MessageBox.Show("Es konnte keine Verbindung zur Velvelor-Datenbank hergestellt werden." + vbNewLine + "Details: " + strErrorTextVelveLor,
                        "Lese Projektdaten aus Velvelor...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Return String.Empty
            End If

            ' Each FieldInfo maps a property of the selection objects to a read-only, unfilterable
            ' column. Only the number column has a fixed width of 70, Sachbearbeiter cannot be
            ' sorted, and SelectAll is registered but hidden.
            Dim listFields = New List(Of FieldInfo)()

            Dim strPrjNrBez = If(pbolReparatur, "Auftrags-Nr.", "Projekt-Nr.")
            listFields.Add(New FieldInfo() With {.FieldName = "PrjNr", .Header = strPrjNrBez, .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            listFields.Add(New FieldInfo() With {.FieldName = "PrjSuchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HAnrede", .Header = "Anrede", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HName1", .Header = "Kundenname-1", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HName2", .Header = "Kundenname-2", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HNr", .Header = "Kunden-Nr", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HTelefon", .Header = "Telefon", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HStraße", .Header = "Straße", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HPLZ", .Header = "PLZ", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "HOrt", .Header = "Ort", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "Sachbearbeiter", .Header = "Sachbearbeiter", .IsReadOnly = True, .IsSortable = False, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            listFields.Add(New FieldInfo() With {.FieldName = "SelectAll", .Header = "", .IsReadOnly = True, .IsSortable = False, .IsFilterable = False, .IsVisible = False})

            ' Info text passed to the find dialog; this method does not itself check the project
            ' status.
            Dim strNotAllowed = "Info: Projekte mit Status: ""Schlußrechnung gedruckt"" oder: ""Rechnung gedruckt"" können nicht importiert werden."

            Dim listSelectedProjektNumbers As List(Of Object) = FindList.ShowFindList(
                listProjekte.OfType(Of Object)().ToList(), listFields, If(pbolReparatur, "Auswahl VelveLor-Aufträge...", "Auswahl VelveLor-Projekte..."),
                SelectionMode.Single, True, "", strNotAllowed, 0, 0, False, False, "", Nothing, False)

            ' The selection is single, so only the first element is used. An empty result skips
            ' the import and returns the still-empty number.
            If listSelectedProjektNumbers.Count > 0 Then

                Dim objProjektAuswahl As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor =
                    DirectCast(listSelectedProjektNumbers(0), CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor)

                Dim strErrorText As String = ""

                ' The local project list is reloaded for this lookup. A match needs both PrjNr and
                ' the repair flag to agree, so a project and a repair order with the same number
                ' stay distinct.
                Dim objProjekt As DataObjectProjekt =
                    ProjektData.GetDataProjektAuswahl(strErrorText, False,
                                                      AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen) _
                        .Find(Function(fc) fc.PrjNr = objProjektAuswahl.PrjNr And fc.Reparatur = objProjektAuswahl.Reparatur)

                If Not IsNothing(objProjekt) Then

                    ' Projekt bereits enthalten
                    Dim strMessage As String = ""
                    ' The "already created" note is left out for entries flagged as
                    ' Arbeitsauftrag, because those are converted below rather than reported as
                    ' duplicates.
                    If Not objProjekt.Arbeitsauftrag Then strMessage &= If(pbolReparatur, "Reparatur: ", "Projekt: ") & objProjekt.PrjNr & " wurde bereits angelegt."
                    If Not objProjekt.Aktiviert Then strMessage &= vbNewLine & "Hinweis: das Projekt ist derzeit deaktiviert. " & vbNewLine & "Nachträgliche Aktivierung: wählen Sie in der Projektauswahl ""alle Projekte"", markieren Sie das Projekt und  klicken dann in der Menüleiste auf ""Projekt"" > ""Bearbeiten""."

                    ' The local search term is replaced only by a different, non-blank VelveLor
                    ' value.
                    If objProjekt.Suchbegriff <> objProjektAuswahl.PrjSuchbegriff AndAlso
                            Not String.IsNullOrEmpty(objProjektAuswahl.PrjSuchbegriff.Trim()) Then
                        ProjektData.UpdateSuchbegriff(objProjekt.PrjNr, objProjekt.Reparatur, objProjektAuswahl.PrjSuchbegriff)
                        strMessage &= vbNewLine & "Suchbegriff (" & objProjektAuswahl.PrjSuchbegriff & ") wurde aktualisiert."
                        ' Setting the number here returns the updated project to the caller. If
                        ' nothing changed and the Arbeitsauftrag flag is not set, the result stays
                        ' empty.
                        strInterneProjekNr = If(objProjekt.Reparatur, "R", "P") + objProjekt.PrjNr
                    End If

                    ' Clearing the Arbeitsauftrag flag on an existing entry also returns its
                    ' number; for example, repair 4711 yields "R4711".
                    If objProjekt.Arbeitsauftrag Then
                        CommonPlanBZP.Classes.PlanBZPData.UpdateProjektArbeitsauftrag(objProjekt.PrjNr, objProjekt.Reparatur, False)
                        strInterneProjekNr = If(objProjekt.Reparatur, "R", "P") + objProjekt.PrjNr
                    End If

                    ' The message appears only when one of the steps above appended text.
                    If Not String.IsNullOrEmpty(strMessage) Then MessageBox.Show(strMessage, "VelveLor-Datenimport...", MessageBoxButton.OK, MessageBoxImage.Asterisk)

                Else

                    ' Projekt anlegen
                    CommonPlanBZP.Classes.PlanBZPData.InsertProjektVelveLor(objProjektAuswahl)
                    ' The number is built from the VelveLor selection, since the new local record
                    ' was just inserted from it.
                    strInterneProjekNr = If(objProjektAuswahl.Reparatur, "R", "P") + objProjektAuswahl.PrjNr

                End If
            End If

            Return strInterneProjekNr

        Catch ex As Exception
            ' Any exception, including one from the dialog or the database calls, is shown here
            ' and yields an empty result.
            CdMsgBox.ShowErr(ex)
            Return String.Empty
        End Try

    End Function

End Class
