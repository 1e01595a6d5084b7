' Shows a window that lists newsletters from the shared newsletter data context and displays the
' selected one's PDF in a document viewer. After the content has rendered, StartInit builds one
' bordered list item per sorted newsletter, stores the Newsletter object in the inner panel's Tag,
' and then selects the first item. A selection change reads that Tag back through
' GetSelectedNewsletter, loads the PDF if the file exists and repaints the highlight. Other
' handlers delete the archived PDFs, or write an XML data file and pass it to an external report
' call for printing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.UserControls.DocumentViewer
Imports Classes

Namespace Windows

Public Class CalvarioNews
	''' <summary>
	''' Background colour that marks the selected list item; InitControls and HighlightSelectItem
	''' both paint with it.
	''' </summary>
	Private _colSelectedItem As Color = Colors.White

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
	End Sub


	'// -----------------------------------------------------------------------------------------------------------------
	Private Function GetSelectedNewsletter() As Newsletter
		' Only items built by InitControls qualify: a Border whose child is the StackPanel named
		' "stpParent", whose Tag holds the Newsletter. No selection or any other kind of item
		' gives Nothing.
		If (IsNothing(radlstNewsletter.SelectedItem) = False) AndAlso TypeOf (radlstNewsletter.SelectedItem) Is Border _
			    AndAlso CType(CType(radlstNewsletter.SelectedItem, Border).Child, StackPanel).Name = "stpParent" Then
			Return CType(CType(radlstNewsletter.SelectedItem, Border).Child, StackPanel).Tag
		Else
			Return Nothing
		End If
	End Function

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub HighlightSelectItem()
		Try
			' Clears the background of every Border item first and then paints only the selected
			' one, so at most one item stays highlighted after each call.
			For Each itmTemp As Object In radlstNewsletter.Items
				If TypeOf itmTemp Is Border Then
					Dim objBorder As Border = CType(itmTemp, Border)
					Dim objStackpanel As StackPanel = CType(objBorder.Child, StackPanel)
					objStackpanel.Background = Nothing
					If objBorder Is radlstNewsletter.SelectedItem Then objStackpanel.Background = New SolidColorBrush(_colSelectedItem)
				End If
			Next

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub InitControls()
		Try
			With radlstNewsletter
				' Rebuilds the list from scratch, so calling this again does not duplicate
				' entries.
				.Items.Clear()
				If IsNothing(AppSettings.NewsletterDataContext) = False Then

					' Adds one item per SortierteListe entry, in that list's order.
					For intNL As Integer = 0 To AppSettings.NewsletterDataContext.SortierteListe.Count - 1
						Dim stpParent As New StackPanel() With {.Name = "stpParent", .Orientation = Orientation.Vertical}
						Dim stpChild As New StackPanel() With {.Orientation = Orientation.Horizontal}

						stpParent.Tag = AppSettings.NewsletterDataContext.SortierteListe(intNL)
						stpParent.ToolTip = AppSettings.NewsletterDataContext.SortierteListe(intNL).PDFFileName
						' The last entry is painted as selected at build time. StartInit then
						' selects index 0, and the highlight moves there only if that newsletter's
						' PDF exists. With 3 entries, item 2 stays painted when item 0's file is
						' missing.
						If intNL = AppSettings.NewsletterDataContext.SortierteListe.Count - 1 Then
							stpParent.Background = New SolidColorBrush(_colSelectedItem)
						End If

						'Logo
						Dim imgLogo As New Image()
						' Relative pack URI that resolves to an image embedded in the IxtaRex
						' assembly's resources.
						Dim strIconPath As String = "/IxtaRex;component/Graphics/newsletter_32.png"
						imgLogo.Height = 32
						imgLogo.Width = 32
						imgLogo.Stretch = Stretch.Uniform
						imgLogo.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strIconPath, UriKind.Relative))

						'Datum
						Dim txtDatum As New TextBlock With {.Text = AppSettings.NewsletterDataContext.SortierteListe(intNL).Datum.ToString("dd.MM.yy") & " (" & AppSettings.NewsletterDataContext.SortierteListe(intNL).Datum.ToString("HH:mm") & ")",
																 .VerticalAlignment = VerticalAlignment.Center,
																 .Margin = New Thickness(5, 0, 0, 0),
																 .FontSize = 14}

						Dim txtTitel As TextBlock

						stpChild.Children.Add(imgLogo)
						stpChild.Children.Add(txtDatum)
						stpParent.Children.Add(stpChild)

						Dim strVersionBeschreibung = String.Empty
						Dim strVersionNr As String = AppSettings.NewsletterDataContext.SortierteListe(intNL).Version

						Dim objNewsletter As Newsletter = AppSettings.NewsletterDataContext.Liste.First()
						' Looks up the version whose VersionNr matches this newsletter's Version.
						' On a match, its description is written onto the list entry. With no
						' match, the entry keeps its existing Beschreibung.
						Dim objVersion = AppSettings.NewsletterDataVersionenContext.Liste.Where(Function(fc) fc.VersionNr = strVersionNr).FirstOrDefault()
						If IsNothing(objVersion) = False Then AppSettings.NewsletterDataContext.SortierteListe(intNL).Beschreibung = objVersion.Beschreibung


						' Shows "Inhalt:", a line break and the description, wrapped at 250 wide
						' and clipped at 200 high.
						txtTitel = New TextBlock With {.Text = "Inhalt: " & vbCrLf &
							AppSettings.NewsletterDataContext.SortierteListe(intNL).Beschreibung,
																 .VerticalAlignment = VerticalAlignment.Top,
																 .HorizontalAlignment = HorizontalAlignment.Left,
																 .Foreground = New SolidColorBrush(Colors.Navy),
																 .Margin = New Thickness(5, 0, 0, 0),
																 .FontSize = 13,
																 .TextWrapping = TextWrapping.Wrap,
																 .Width = 250,
																 .MaxHeight = 200
																	}

						stpParent.Children.Add(txtTitel)

						' A bottom-only 1px border separates consecutive entries.
						Dim bdr As New Border() With {.BorderThickness = New Thickness(0, 0, 0, 1), .BorderBrush = New SolidColorBrush(Colors.Gainsboro)}
						bdr.Child = stpParent

						' The Border itself is the list item, and GetSelectedNewsletter depends on
						' this Border > StackPanel > Tag structure.
						.Items.Add(bdr)
					Next
				End If
			End With

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub LoadNewsletter(pstrFileName As String)
		Try
			' The viewer takes the document as a file path string.
			docvwDocViewer.Document = pstrFileName

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Public Sub StartInit()
		Try
			InitControls()
			' Selecting index 0 raises SelectionChanged, which loads the first entry's PDF.
			If radlstNewsletter.Items.Count > 0 Then radlstNewsletter.SelectedIndex = 0

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub


	'// -----------------------------------------------------------------------------------------------------------------
	'// --- E V E N T S
	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub Evt_hypVersionReset_Click(sender As Object, e As RoutedEventArgs)
		Try
			' Nothing is deleted unless the user answers Yes.
			If Forms.MessageBox.Show("Versionsnummern zurücksetzen und lokal archivierte Newsletter löschen?", "Calvario-News...", Forms.MessageBoxButtons.YesNo, Forms.MessageBoxIcon.Question) = Forms.DialogResult.Yes Then
				' The path is joined without a separator, so VelvelorPfadServer must end with one.
				Dim strNewsletterDirectory As String = AppSettings.VelvelorPfadServer & "IxtaRex\Newsletter"
				Dim diNewsletter As New System.IO.DirectoryInfo(strNewsletterDirectory)

				' Deletes only files whose extension is .pdf in any letter case. Other files in
				' the folder are kept.
				For Each fi As System.IO.FileInfo In diNewsletter.GetFiles()
					If fi.Extension.ToUpper = ".PDF" Then
						' Detaches the viewer from a file it is currently showing before that file
						' is deleted.
						If docvwDocViewer.Document = fi.FullName Then docvwDocViewer.Document = Nothing
						' Clears the read-only flag first, because File.Delete throws on read-only
						' files.
						FileHelper.SetFileAttributeReadOnly(fi.FullName, False)
						System.IO.File.Delete(fi.FullName)
					End If
				Next

				Forms.MessageBox.Show("Die Änderungen werden beim nächsten Aufruf des InfoCenters wirksam.", "Calvario-News...", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
				' Closes the window without rebuilding the list.
				Close()
			End If

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub Evt_CalvarioNews_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
		Try
			' Initialisation waits until ContentRendered, so it runs only once the window is
			' shown.
			StartInit()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub Evt_radlstNewsletter_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radlstNewsletter.SelectionChanged
		Try
			Dim objNewsletter As Newsletter = GetSelectedNewsletter()
            If IsNothing(objNewsletter) = False Then
                Dim strFileName As String = objNewsletter.PDFFileName
				' If the file is missing, nothing is loaded and the highlight is not changed, so
				' the previous document stays visible.
				If IO.File.Exists(strFileName) = True Then
					LoadNewsletter(strFileName)
					HighlightSelectItem()
				End If
			End If

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	'// -----------------------------------------------------------------------------------------------------------------
	Private Sub Evt_radmnuitmDruck_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmDruck.Click
		Try
			Dim objNewsletter As Newsletter = GetSelectedNewsletter()
            ' Without a selection, the user is told to pick a newsletter and printing stops.
            If IsNothing(objNewsletter) Then
                Forms.MessageBox.Show("Bitte wählen Sie erst das zu druckende Newsletter aus.", "IxtaRex - kein Newsletter ausgewählt.", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
                Exit Sub
            End If

            ' ReportPfad is joined without a separator, so it must end with one for both the
            ' folder and the XML path to be correct.
            If IO.Directory.Exists(AppSettings.ReportPfad) = False Then IO.Directory.CreateDirectory(AppSettings.ReportPfad)
            Dim xmlDataPath As String = AppSettings.ReportPfad & "Calvario Newsletter.xml"
            ' Removes any XML left from an earlier print before the new file is written.
            If IO.File.Exists(xmlDataPath) = True Then IO.File.Delete(xmlDataPath)

            'XML anlegen
            Dim xmlDok As XDocument = New XDocument
            ' Resulting structure: a timestamp comment, then Report/Variablen/PdfDateipfad holding
            ' the selected newsletter's PDF path.
            Dim xElemReport As XElement = New XElement("Report")
            xmlDok.Add(New XComment("Datenaufbereitung Calvario Newsletter aus IxtaRex (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")"))
            xmlDok.Add(xElemReport)

            'Variable anlegen
            Dim xElemVariable As XElement = New XElement("Variablen")
            xElemVariable.Add(New XElement("PdfDateipfad", objNewsletter.PDFFileName))
            xElemReport.Add(xElemVariable)

            ' The file must be saved before the report call, which receives its path in the XML
            ' argument.
            xmlDok.Save(xmlDataPath)
            ' The XML path is quoted because it contains a space ("Calvario Newsletter.xml").
            ProgramCaller.CallWinReport("Modus=P Modul=0002 XML=""" & xmlDataPath & """ WinTitle=""IxtaRex - Calvario Newsletter""", False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
