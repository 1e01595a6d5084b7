' Implements the main window's toolbar "delete" and "new" actions, both dispatching on
' AppSettings.ActitveBereich to the user control of the active area. Delete gathers the selection,
' warns if it is empty, asks for confirmation, then removes records through ProjektData and/or
' files on disk and updates the grid. New raises the area's add-new event. Both adjust the tree
' view node of AppSettings.ActiveMember by the difference between its stored count and the grid's
' row count. Delete branches that do not leave early finish by recounting that node from the file
' system.
Imports System.IO
Imports System.Windows
Imports System.Collections.ObjectModel
Imports Telerik.Windows.Controls
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports WinArchivData

Partial Public Class Main
	Inherits Window

#Region "Events"

#End Region

	Private Sub ToolbarLöschen()
		' Caps how many names a confirmation lists. With 25 selected photos, 20 paths are shown,
		' followed by "und weitere 5 Bilder".
		Dim MaxMeldungLen = 20

		Try

			'UC-Abhängige Invocation:
			'==========================

			Select Case AppSettings.ActitveBereich

				Case Is = GlobalSettings.BereichDetail.PrjRepDokumente

					' Project documents are tiles in a tile view, and the selection is read from
					' SelectedItems.
					If _DokumentUserCtrl.radtivDokumente.SelectedItems.Count = 0 Then
						MessageBox.Show("Bitte markieren Sie die Dokumente die gelöscht werden sollen.",
											"keine Dokumente ausgewählt...",
											MessageBoxButton.OK,
											MessageBoxImage.Information)
						Exit Sub
					End If

					Dim recnrs As New List(Of Integer)
					Dim tileItems = _DokumentUserCtrl.radtivDokumente.SelectedItems
					Dim filesToDelete As New List(Of RadTileViewItem)
					Dim filesToDeleteFromFileServer As New List(Of String)

					For Each tileItem As RadTileViewItem In tileItems
						' The record number is carried in the tile's Name and the file path in its
						' Tag.
						Dim name = tileItem.Name  ' fe1.recnr
						Dim tag As String = CStr(tileItem.Tag)
						' Any name containing "RECNR" in any case qualifies. Substring(5) takes
						' everything after the first five characters, so "recnr123" gives 123.
						' Only tiles that parse go to the database and view lists, while files are
						' gathered for every qualifying tile.
						If name.ToUpper.Contains("RECNR") Then
							Dim recnr As Integer = 0
							If Integer.TryParse(name.Substring(5), recnr) = True Then
								recnrs.Add(recnr)
								filesToDelete.Add(tileItem)
							End If
							If Not String.IsNullOrEmpty(tag) Then
								If File.Exists(tag) Then
									filesToDeleteFromFileServer.Add(tag)
								End If
								' A .ll file has a PDF of the same base name in the same folder,
								' which is deleted too: "X\a.ll" becomes "X\a.pdf". Only files
								' that exist are queued.
								If LCase(Path.GetExtension(tag)) = ".ll" Then
									tag = Path.Combine(Path.GetDirectoryName(tag), Path.GetFileNameWithoutExtension(tag)) & ".pdf"
									If File.Exists(tag) Then
										filesToDeleteFromFileServer.Add(tag)
									End If
								End If
							End If
						End If
					Next

					' If no tile name parsed, nothing is deleted and no message is shown. The
					' file-system recount at the end still runs.
					If recnrs.Count > 0 Then

						If MessageBox.Show("Sie haben " & recnrs.Count.ToString & " Dokumente zum Löschen markiert." & vbNewLine & "Sollen diese jetzt gelöscht werden?",
									"Dokumente löschen...",
									MessageBoxButton.YesNo,
									MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then

							' The order is database, then view, then viewer cleared, then files,
							' so the viewer no longer shows a document whose file is being
							' removed.

							'Die Dokumente aus der Datenbank löschen:
							'==========================================
							Dim tätigkeiten As New ObservableCollection(Of Object)
							' The delete call takes a collection of objects, which is the same
							' shape the activity grids pass directly. Here each record is wrapped
							' in a Tätigkeit that carries only its RecordNr.
							For Each recnr In recnrs
								tätigkeiten.Add(New Tätigkeit With {.RecordNr = recnr})
							Next

							Dim errString = ""
							ProjektData.DeleteDataTätigkeiten(tätigkeiten, errString)
							' A non-empty errString after the call signals failure. Leaving here
							' keeps the tiles and files untouched and also skips the final
							' recount.
							If Not String.IsNullOrEmpty(errString) Then
								Dim errormeldung = "Fehler beim Löschen der Dokumente aus der Datenbank"
								CdMsgBox.ShowMsg(errormeldung,
																	 "Fehlermeldung",
																	 errormeldung & vbNewLine & vbNewLine & errString,
																	 "Details:", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.None)
								Exit Sub
							End If

							For Each tileItem In filesToDelete
								_DokumentUserCtrl.radtivDokumente.Items.Remove(tileItem)
							Next

							_DokumentUserCtrl.ucDocuViewer.Document = ""

							For Each fileToDelete In filesToDeleteFromFileServer
								' The read-only attribute is cleared first because File.Delete
								' fails on read-only files. An exception jumps to the outer Catch,
								' leaving later files in place.
								FileHelper.SetFileAttributeReadOnly(fileToDelete, False)
								File.Delete(fileToDelete)
							Next

						End If

					End If


				Case Is = GlobalSettings.BereichDetail.TelefonNotizen

					' OfType drops any selected rows that are not Anrufliste.
					Dim selectedAnrufe = _TelefonatUserCtrl.radgrdTelefonate.SelectedItems.OfType(Of Anrufliste).ToList

					If selectedAnrufe.Count = 0 Then
						MessageBox.Show("Bitte markieren Sie innerhalb der Auflistung die Anrufe, die gelöscht werden soll(en).",
											"Anrufe löschen...",
											MessageBoxButton.OK,
											MessageBoxImage.Information)
						Exit Sub
					End If

					' "Folgende" + "n Anruf" yields "Folgenden Anruf" for one call. Several calls
					' give "Folgende Anrufe".
					Dim messageText = "Folgende" & If(selectedAnrufe.Count = 1, "n Anruf", " Anrufe") & " löschen:" & vbNewLine
					For Each anruf In selectedAnrufe
						' The date prefix appears only when Datum has a value, otherwise just the
						' title is listed.
						messageText &= If(anruf.Datum.HasValue, anruf.Datum.Value.ToString("dd.MM.yy") & ": ", "") & anruf.Titel & vbNewLine
					Next

					Dim messageResult = MessageBox.Show(messageText, "Anruf löschen", MessageBoxButton.YesNo, MessageBoxImage.Question)

					If messageResult = MessageBoxResult.Yes Then

						Dim errString = ""
						' Calls are deleted by their RecordNr values only.
						ProjektData.DeleteDataAnrufListe((From al As Anrufliste In selectedAnrufe Select al.RecordNr).ToList, errString)
						If Not String.IsNullOrEmpty(errString) Then
							Dim errormeldung = "Fehler beim Löschen der Anruf-Notizen aus der Datenbank"
							CdMsgBox.ShowMsg(errormeldung,
																 "Fehlermeldung",
																 errormeldung & vbNewLine & vbNewLine & errString,
																 "Details:", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.None)
							Exit Sub
						End If

						Dim treeViewItemMember = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)
						' The node's count is read before removal, and a missing count is treated
						' as 0.
						Dim count = If(GetTreeViewItemObjectsCount(treeViewItemMember), 0)

						For Each anruf In selectedAnrufe
							' ItemsSource must be a List(Of Anrufliste), otherwise CType throws
							' and the outer Catch reports it after the database delete has already
							' happened.
							CType(_TelefonatUserCtrl.radgrdTelefonate.ItemsSource, List(Of Anrufliste)).Remove(anruf)
						Next

						' A plain List raises no change notification, so the grid must be rebound
						' to show the removals.
						_TelefonatUserCtrl.radgrdTelefonate.Rebind()

						Dim anzahlNachher = _TelefonatUserCtrl.radgrdTelefonate.Items.Count
						' The correction is rows after minus the stored count. With a stored 10
						' and 7 rows left, the node is adjusted by −3.
						RefreshTreeViewItemObjectsCount(treeViewItemMember, anzahlNachher - count)

					End If

					' Leaving here skips the file-system recount, since these entries are database
					' records.
					Exit Sub


				' Visits and category activities share one flow and differ only in which grid is
				' used.
				Case Is = GlobalSettings.BereichDetail.Besuche, GlobalSettings.BereichDetail.KategorienTaetigkeit

					Dim ucRadGrid As ObservableCollection(Of Object)

					If AppSettings.ActitveBereich = GlobalSettings.BereichDetail.Besuche Then
						ucRadGrid = _BesuchUserCtrl.radgrdBesuche.SelectedItems
					ElseIf AppSettings.ActitveBereich = GlobalSettings.BereichDetail.KategorienTaetigkeit Then
						ucRadGrid = _KategorieTatUserCtrl.radgrdKategorieTat.SelectedItems
					Else
						Throw New NotImplementedException("ToolbarLöschen: für den Bereich mit der Nr " & AppSettings.ActitveBereich.ToString & " ist keine Implementierung vorhanden.")
					End If

					If ucRadGrid.Count = 0 Then
						MessageBox.Show("Bitte markieren Sie innerhalb der Auflistung die Tätigkeit(en), die gelöscht werden soll(en).",
											"Tätigkeit(en) löschen...",
											MessageBoxButton.OK,
											MessageBoxImage.Information)
						Exit Sub
					End If

					Dim messageText = "Folgende " & If(ucRadGrid.Count = 1, "Tätigkeit", "Tätigkeiten") & " löschen:" & vbNewLine
					For Each itm In ucRadGrid
						' Each selected item is cast to Tätigkeit, and a row of any other type
						' throws.
						messageText &= CType(itm, Tätigkeit).Datum.ToString("dd.MM.yy") & ": " & CType(itm, Tätigkeit).Titel & vbNewLine
					Next

					Dim messageResult = MessageBox.Show(messageText, "Tätigkeit löschen", MessageBoxButton.YesNo, MessageBoxImage.Question)

					If messageResult = MessageBoxResult.Yes Then

						Dim errString = ""
						' The selected grid items are handed to the delete call as they are.
						ProjektData.DeleteDataTätigkeiten(ucRadGrid, errString)
						If Not String.IsNullOrEmpty(errString) Then
							Dim errormeldung = "Fehler beim Löschen der Tätigkeiten aus der Datenbank"
							CdMsgBox.ShowMsg(errormeldung,
																 "Fehlermeldung",
																 errormeldung & vbNewLine & vbNewLine & errString,
																 "Details:", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.None)
							Exit Sub
						End If

						Dim treeViewItemMember = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)
						' The count is captured before the grid changes so that the delta below
						' reflects the removals.
						Dim count = If(GetTreeViewItemObjectsCount(treeViewItemMember), 0)

						Dim anzahlNachher = 0

						If AppSettings.ActitveBereich = GlobalSettings.BereichDetail.Besuche Then
							For Each tat As Tätigkeit In ucRadGrid
								' ItemsSource is expected to be a List(Of Tätigkeit), and Rebind
								' makes the grid show the shortened list.
								CType(_BesuchUserCtrl.radgrdBesuche.ItemsSource, List(Of Tätigkeit)).Remove(tat)
							Next
							_BesuchUserCtrl.radgrdBesuche.Rebind()

							anzahlNachher = _BesuchUserCtrl.radgrdBesuche.Items.Count

						ElseIf AppSettings.ActitveBereich = GlobalSettings.BereichDetail.KategorienTaetigkeit Then
							For Each tat As Tätigkeit In ucRadGrid
								CType(_KategorieTatUserCtrl.radgrdKategorieTat.ItemsSource, List(Of Tätigkeit)).Remove(tat)
							Next
							_KategorieTatUserCtrl.radgrdKategorieTat.Rebind()

							anzahlNachher = _KategorieTatUserCtrl.radgrdKategorieTat.Items.Count

						End If

						' With a stored count of 5 and 3 rows remaining, the node is adjusted by
						' −2.
						RefreshTreeViewItemObjectsCount(treeViewItemMember, anzahlNachher - count)
					End If

					' As with calls, the file-system recount is skipped.
					Exit Sub

				Case Is = GlobalSettings.BereichDetail.Bilder

					If _PhotoViewer.VM.SelektiertePhotos.Count > 0 Then
						Dim messageText = "Folgende Bilder löschen:" & vbNewLine
						Dim anzahl = 0
						For Each photo In _PhotoViewer.VM.SelektiertePhotos
							anzahl += 1
							' Entries 1–20 are listed. The 21st adds the remainder note and ends
							' the loop, so the note is written only once.
							If anzahl <= MaxMeldungLen Then
								messageText &= photo.FullName & vbNewLine
							Else
								messageText &= "und weitere " & (_PhotoViewer.VM.SelektiertePhotos.Count - MaxMeldungLen).ToString & " Bilder"
								Exit For
							End If
						Next

						Dim messageResult = MessageBox.Show(messageText, "Bilder löschen", MessageBoxButton.YesNo, MessageBoxImage.Question)

						If messageResult = MessageBoxResult.Yes Then
							' Iterating a copy keeps the loop valid while Photos changes. Each
							' photo's database entry, keyed by full path, is removed before its
							' file.
							For Each itm As DocuInfo In _PhotoViewer.VM.SelektiertePhotos.ToList
								Dim errString = ""
								ProjektData.DeleteDataBilder(itm.FullName, errString)
								' On a failure, photos handled earlier are already deleted in both
								' database and disk. The selection is not cleared in that case.
								If Not String.IsNullOrEmpty(errString) Then
									Dim errormeldung = "Fehler beim Löschen der Bild-Daten aus der Datenbank"
									CdMsgBox.ShowMsg(errormeldung,
																		 "Fehlermeldung",
																		 errormeldung & vbNewLine & vbNewLine & errString,
																		 "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.None)
									Exit Sub
								End If
								FileHelper.SetFileAttributeReadOnly(itm.FullName, False)
								File.Delete(itm.FullName)

								_PhotoViewer.VM.Photos.Remove(itm)
							Next
							' The selection is emptied only after every photo was handled.
							_PhotoViewer.VM.SelektiertePhotos.Clear()
						End If
					Else
						MessageBox.Show("Sie haben keine Bilder zum Löschen markiert." & vbNewLine &
														"Sie können Bilder per 'Klick' auf das entsprechende Bild auswählen.",
														"Bilder löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
					End If


				Case Is = GlobalSettings.BereichDetail.Notizen

					Dim selDateien As New List(Of String)
					Dim selTileviewitem As New List(Of RadTileViewItem)
					Dim messageText = "Folgende Dateien löschen:" & vbNewLine

					' All tiles are scanned for IsSelected rather than reading SelectedItems, and
					' each Tag supplies the file path. Notes are files only, with no database
					' call.
					For Each child As RadTileViewItem In _DokumentUserCtrl.radtivDokumente.Items
						If child.IsSelected Then
							selTileviewitem.Add(child)
							selDateien.Add(CStr(child.Tag))
							If selTileviewitem.Count <= MaxMeldungLen Then
								messageText &= child.Header.ToString & vbNewLine
							ElseIf selTileviewitem.Count = MaxMeldungLen + 1 AndAlso _DokumentUserCtrl.radtivDokumente.SelectedItems.Count - MaxMeldungLen > 0 Then
								messageText &= "und weitere " & (_DokumentUserCtrl.radtivDokumente.SelectedItems.Count - MaxMeldungLen).ToString & " Dateien"
							End If
						End If
					Next

					If selDateien.Count > 0 Then

						Dim messageResult = MessageBox.Show(messageText, "Notizen löschen", MessageBoxButton.YesNo, MessageBoxImage.Question)

						If messageResult = MessageBoxResult.Yes Then

							For Each child In selTileviewitem
								' Tiles are removed from the view before their files are deleted.
								_DokumentUserCtrl.radtivDokumente.Items.Remove(child)
							Next

							For Each datei In selDateien
								FileHelper.SetFileAttributeReadOnly(datei, False)
								File.Delete(datei)
							Next

						End If
					Else
						MessageBox.Show("Sie haben keine Dateien zum Löschen markiert." & vbNewLine &
														"Sie können Notizen per 'Klick' auf das entsprechende Element auswählen.",
														"Dateien löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
					End If


				Case Is = GlobalSettings.BereichDetail.CAD

					Dim selDateien As New List(Of String)
					Dim selTileviewitem As New List(Of RadTileViewItem)
					Dim messageText = "Folgende CAD-Zeichnung(en) löschen:" & vbNewLine

					' CAD drawings follow the same flow as notes, with the same tile view, 20-name
					' cap and file-only deletion.
					For Each child As RadTileViewItem In _DokumentUserCtrl.radtivDokumente.Items
						If child.IsSelected Then
							selTileviewitem.Add(child)
							selDateien.Add(CStr(child.Tag))
							If selTileviewitem.Count <= MaxMeldungLen Then
								messageText &= child.Header.ToString & vbNewLine
							ElseIf selTileviewitem.Count = MaxMeldungLen + 1 AndAlso _DokumentUserCtrl.radtivDokumente.SelectedItems.Count - MaxMeldungLen > 0 Then
								messageText &= "und weitere " & (_DokumentUserCtrl.radtivDokumente.SelectedItems.Count - MaxMeldungLen).ToString & " Dateien"
							End If
						End If
					Next

					If selDateien.Count > 0 Then

						Dim messageResult = MessageBox.Show(messageText, "CAD-Zeichnung(en) löschen", MessageBoxButton.YesNo, MessageBoxImage.Question)

						If messageResult = MessageBoxResult.Yes Then

							For Each child In selTileviewitem
								' The view is updated first, then the drawing files are removed
								' from disk.
								_DokumentUserCtrl.radtivDokumente.Items.Remove(child)
							Next

							For Each datei In selDateien
								FileHelper.SetFileAttributeReadOnly(datei, False)
								File.Delete(datei)
							Next

						End If
					Else
						MessageBox.Show("Sie haben keine Dateien zum Löschen markiert." & vbNewLine &
														"Sie können Notizen per 'Klick' auf das entsprechende Element auswählen.",
														"Dateien löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
					End If


				Case Is = GlobalSettings.BereichDetail.Mails

					Dim messageText = ""
					Dim anzahl = _MailUserCtrl.radgrdMails.SelectedItems.Count
					' An empty selection exits before the recount. One mail is named in the
					' question, while several are only counted.
					If anzahl = 0 Then
						MessageBox.Show("Markieren Sie innerhalb der Auflistung die Mails, die gelöscht werden sollen.", "Mails löschen...")
						Exit Sub
					ElseIf anzahl = 1 Then
						messageText = "Mail: " & CType(_MailUserCtrl.radgrdMails.SelectedItems(0), DocuInfo).Name & " löschen?"
					ElseIf anzahl > 1 Then
						messageText = "Sie haben " & _MailUserCtrl.radgrdMails.SelectedItems.Count.ToString & " Mails ausgewählt." & vbNewLine & "Sollen diese jetzt gelöscht werden?"
					End If

					Dim messageResult = MessageBox.Show(messageText, "Mails löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question)
					If messageResult = MessageBoxResult.Yes Then
						' ItemsSource is taken as the List(Of DocuInfo) behind the grid, so
						' removals below change that same list.
						Dim items As List(Of DocuInfo) = _MailUserCtrl.radgrdMails.ItemsSource
						For Each itm As DocuInfo In _MailUserCtrl.radgrdMails.SelectedItems
							' The mail's preview folder is removed before the mail file itself.
							Common.VB.Classes.MailPreview.DeleteMailPreviewFolder(itm.FullName)
							FileHelper.SetFileAttributeReadOnly(itm.FullName, False)
							File.Delete(itm.FullName)

							items.Remove(itm)
						Next
						_MailUserCtrl.radgrdMails.SelectedItems.Clear()

						' Setting ItemsSource to Nothing and back to the same list forces the grid
						' to drop the removed rows, which a plain List would not announce.
						_MailUserCtrl.radgrdMails.ItemsSource = Nothing
						_MailUserCtrl.radgrdMails.ItemsSource = items
						_MailUserCtrl.radgrdMails.Rebind()
					End If


				Case Is = GlobalSettings.BereichDetail.Briefe, GlobalSettings.BereichDetail.SprachNotizen, GlobalSettings.BereichDetail.KategorienDokument
					' Letters, voice notes and document categories all use the active control as a
					' DocuInfoUserCtrl, so the cast fails if another control is active.
					Dim docInfoUserCtrl As DocuInfoUserCtrl = ActiveUserCtrl
					Dim messageText = ""
					Dim anzahl = docInfoUserCtrl.radgrdDocuInfos.SelectedItems.Count
					If anzahl = 0 Then
						MessageBox.Show("Markieren Sie innerhalb der Auflistung die Dokumente, die gelöscht werden sollen.", "Dokumente löschen...")
						Exit Sub
					ElseIf anzahl = 1 Then
						messageText = "Dokument: " & CType(docInfoUserCtrl.radgrdDocuInfos.SelectedItems(0), DocuInfo).Name & " löschen?"
					ElseIf anzahl > 1 Then
						messageText = "Sie haben " & docInfoUserCtrl.radgrdDocuInfos.SelectedItems.Count.ToString & " Dokumente ausgewählt." & vbNewLine & "Sollen diese jetzt gelöscht werden?"
					End If

					Dim messageResult = MessageBox.Show(messageText, "Dokumente löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question)
					If messageResult = MessageBoxResult.Yes Then
						Dim items As List(Of DocuInfo) = docInfoUserCtrl.radgrdDocuInfos.ItemsSource

						' The viewer is cleared before any file is deleted so it no longer shows a
						' document being removed.
						docInfoUserCtrl.ucDocuViewer.Document = ""
						For Each itm As DocuInfo In docInfoUserCtrl.radgrdDocuInfos.SelectedItems
							FileHelper.SetFileAttributeReadOnly(itm.FullName, False)
							File.Delete(itm.FullName)

							items.Remove(itm)
						Next

						' The same reset-and-rebind as for mails makes the grid reflect the
						' shortened list.
						docInfoUserCtrl.radgrdDocuInfos.ItemsSource = Nothing
						docInfoUserCtrl.radgrdDocuInfos.ItemsSource = items
						docInfoUserCtrl.radgrdDocuInfos.Rebind()
					End If

			End Select

			' This runs after branches that did not leave early and updates the active member's
			' node from what remains on disk.
			Dim treeViewItemActiveMember = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)
			RefreshAnzahlObjekteFromFileSystem(treeViewItemActiveMember)

		Catch ex As Exception
			' Any exception in any branch ends here, and steps already completed stay done.
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try

	End Sub


	''' <summary>
	''' Handles the toolbar "new" action for calls, visits and category activities. Other areas do
	''' nothing apart from the lookups below.
	''' </summary>
	Private Sub ToolbarNeu()

		Try
			Dim treeViewItemMember = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)
			' The node's count is taken before the event so that the delta covers only rows added
			' by the handlers.
			Dim countOld = If(GetTreeViewItemObjectsCount(treeViewItemMember), 0)

			Select Case AppSettings.ActitveBereich
				Case Is = GlobalSettings.BereichDetail.TelefonNotizen
					' RaiseEvent runs the handlers synchronously, so the row count below is read
					' after they return. Rows added later are not counted.
					RaiseEvent EventTelefonatAddNew(Me, EventArgs.Empty)
					RefreshTreeViewItemObjectsCount(treeViewItemMember, _TelefonatUserCtrl.radgrdTelefonate.Items.Count - countOld)

				Case Is = GlobalSettings.BereichDetail.Besuche
					RaiseEvent EventTätigkeitBesuchAddNew(Me, EventArgs.Empty)
					' With a stored count of 4 and 5 rows after the event, the node is adjusted by
					' +1.
					RefreshTreeViewItemObjectsCount(treeViewItemMember, _BesuchUserCtrl.radgrdBesuche.Items.Count - countOld)

				Case Is = GlobalSettings.BereichDetail.KategorienTaetigkeit
					RaiseEvent EventTätigkeitKategorieTatAddNew(Me, EventArgs.Empty)
					RefreshTreeViewItemObjectsCount(treeViewItemMember, _KategorieTatUserCtrl.radgrdKategorieTat.Items.Count - countOld)

			End Select
		Catch ex As Exception
			' Failures in the event handlers or the count update are reported here rather than
			' propagated.
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try

	End Sub


#Region "Member"

#End Region


End Class
