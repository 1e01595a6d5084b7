' Shows imported photo files in a grid, lets the user assign each photo to a project or repair
' order, and on OK tries to file each assigned photo into the customer documentation folders. The
' constructor builds one Photo per file from the .META file beside it and loads the project list
' into _Projekte. The search button fills _ProjektSelected, which the per-row button and the
' all-photos link then copy into the Photo items the grid shows. The OK/Cancel handler empties the
' grid and, only for OK, passes those items to BilderProjektZuordnen, which archives, copies and
' deletes files and writes one protocol text.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.UserControls
Imports DataObjects

Public Class PhotoAuflistung
#Region "Konstrukor"
    ''' <summary>
    ''' pBilderInfos must not be Nothing, because GetPhotos enumerates it. Any exception while
    ''' reading metadata or loading projects is shown in a message box, and the window still opens
    ''' with whatever was assigned before the failure.
    ''' </summary>
    Sub New(pBilderInfos As List(Of IO.FileInfo), Optional ByVal pbolMitDatum As Boolean = True)
        InitializeComponent()
        Try
            Dim mlistPhotos As List(Of Photo) = Me.GetPhotos(pBilderInfos)
            ' The grid's ItemsSource must be an ObservableCollection(Of Photo), because every
            ' handler below casts it back to that exact type.
            Me.radgrdFotoÜbersicht.ItemsSource = New ObjectModel.ObservableCollection(Of Photo)(mlistPhotos)

            ' _Projekte is filled only here. The search list and the lookup in
            ' BilderProjektZuordnen both read this same list.
            _Projekte = SynchroData.GetDataProjekte

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid items in the same order as the given files. Every photo starts as "kein
    ''' Projekt", the marker BilderProjektZuordnen uses to skip unassigned photos.
    ''' </summary>
    Private Function GetPhotos(pBilderInfos As List(Of IO.FileInfo)) As List(Of Photo)

        Dim lisPhotos As New List(Of Photo)

        For Each fiBild In pBilderInfos
            ' The sidecar has the same base name as the image with a .META extension, for example
            ' C:\Import\IMG_01.jpg gives C:\Import\IMG_01.META.
            Dim strMetaFilepath As String = fiBild.DirectoryName & "\" & IO.Path.GetFileNameWithoutExtension(fiBild.Name) & ".META"
            ' Every key is read from section "Metadaten", with an empty string as the default. A
            ' missing sidecar therefore gives empty notes, GPS and capture date.
            Dim strNotizen As String = IniFileHelper.ReadFromIni("Metadaten", "Zusatzinfo", "", strMetaFilepath)
            Dim strGPS As String = IniFileHelper.ReadFromIni("Metadaten", "GPS", "", strMetaFilepath)
            Dim strAufnahme As String = IniFileHelper.ReadFromIni("Metadaten", "Aufnahme", "", strMetaFilepath)
            Dim ltmAufnahme As DateTime
            ' The return value is ignored. If the text is empty or does not match "dd.MM.yyyy
            ' HH:mm", ltmAufnahme stays DateTime.MinValue, which later gives a date folder named
            ' "01.01.01".
            DateTime.TryParseExact(strAufnahme, "dd.MM.yyyy HH:mm", Nothing, Globalization.DateTimeStyles.None, ltmAufnahme)

            Dim newPhoto As New Photo With {.ImageFilePath = fiBild.FullName, .AufnahmeDatum = ltmAufnahme, .PrjNr = "kein Projekt", .Notizen = strNotizen, .GPS = strGPS}
            lisPhotos.Add(newPhoto)
        Next

        Return lisPhotos
    End Function
#End Region

#Region "Member"
    ''' <summary>
    ''' Loaded once in the constructor. It is the source for the project search and for matching
    ''' PrjNr plus Reparatur when filing.
    ''' </summary>
    Private _Projekte As List(Of Projekt)
    ''' <summary>
    ''' Stays Nothing until a search returns a result. The per-row button checks for Nothing, and
    ''' the all-photos link does nothing while it is Nothing.
    ''' </summary>
    Private _ProjektSelected As Projekt = Nothing
#End Region

#Region "Events"

    ''' <summary>
    ''' Handles both buttons. The collection is emptied in either case, and only the OK sender
    ''' triggers filing, before the window closes.
    ''' </summary>
    Private Sub Event_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            Dim instCol As ObjectModel.ObservableCollection(Of Photo) = CType(Me.radgrdFotoÜbersicht.ItemsSource, ObjectModel.ObservableCollection(Of Photo))
            ' A list copy is taken first, because clearing the collection on the next line would
            ' otherwise leave nothing to file.
            Dim lisPhotos As List(Of Photo) = instCol.ToList
            instCol.Clear()
            ' Clearing the grid's items and then forcing a collection with finalizers makes the
            ' grid's objects for these photos collected and finalized before BilderProjektZuordnen
            ' copies and deletes the files.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If sender Is radbtnOK Then
                Me.BilderProjektZuordnen(lisPhotos)
            End If
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Works through the photos one by one. For each assigned photo with a customer number it
    ''' optionally archives it in the DMS, copies the image, notes, GPS and voice memo into the
    ''' dated project folder, deletes the sources, and updates the import record. Every outcome is
    ''' appended to one protocol string.
    ''' </summary>
    Private Sub BilderProjektZuordnen(plisPhotos As List(Of Photo))
        Dim mstrProtocolOld As String = "============================================================================================================================================" & vbCrLf &
            DateTime.Today.ToString("dd.MM.yy") & " (" & DateTime.Now.ToString("HH:mm") & " Uhr)" & vbCrLf &
            "Aktion: Bilder ohne Projektuordnung."

        ' mstrProtocol starts as the header: a separator line, the date and time, and the action
        ' text. One line is appended per photo result or error.
        Dim mstrProtocol As String = mstrProtocolOld
        Dim DokuPath As String
        Try
            DokuPath = AppSettings.DokuPath
            ' One exception ends the whole loop. Photos already handled stay moved, the later ones
            ' stay in the source folder, and the Catch adds the message to the protocol.
            For Each instPhoto In plisPhotos
                If instPhoto.PrjNr <> "kein Projekt" Then

                    Dim strBildName As String = IO.Path.GetFileName(instPhoto.ImageFilePath)
                    ' A project matches only when both PrjNr and the Reparatur flag are equal, so
                    ' the same number as project and as repair order are told apart. A photo with
                    ' no match is skipped without any protocol line.
                    Dim instPrj As Projekt = Me._Projekte.Find(Function(fc) fc.PrjNr = instPhoto.PrjNr And fc.Reparatur = instPhoto.Reparatur)  'Find-Predicate: Bedingung
                    If Not IsNothing(instPrj) Then
                        Dim strKunden_InteressentenNr As String = instPrj.KundeNr
                        Dim strKundenname As String = instPrj.HName1
                        Dim strSuchbegriff As String = instPrj.Suchbegriff

                        If Not String.IsNullOrEmpty(strKunden_InteressentenNr) Then
                            Dim strDestFolder As String = String.Empty
                            Dim strKI_Flag As String = "K"
                            ' The leading and trailing backslashes let this be joined directly
                            ' between the number and PrjNr.
                            Dim strRepFlag As String = If(instPhoto.Reparatur, "\Reparatur\", "\Projekt\")

                            Select Case True
                                Case strKunden_InteressentenNr.StartsWith("K") 'kundennr           
                                    strKunden_InteressentenNr = strKunden_InteressentenNr.Substring(1)
                                    ' Example: KundeNr "K1234", project "P77", captured 05.03.2024
                                    ' gives DokuPath & "Kunden\1234\Projekt\P77\Bilder\05.03.24\".
                                    ' DokuPath must end with a backslash for this to join.
                                    strDestFolder = DokuPath & "Kunden\" & strKunden_InteressentenNr & strRepFlag & instPhoto.PrjNr & "\Bilder\" & instPhoto.AufnahmeDatum.ToString("dd.MM.yy") & "\"
                                Case strKunden_InteressentenNr.StartsWith("I") 'interessentennr           
                                    strKI_Flag = "I"
                                    strKunden_InteressentenNr = strKunden_InteressentenNr.Substring(1)
                                    strDestFolder = DokuPath & "Interessenten\" & strKunden_InteressentenNr & strRepFlag & instPhoto.PrjNr & "\Bilder\" & instPhoto.AufnahmeDatum.ToString("dd.MM.yy") & "\"
                                Case strKunden_InteressentenNr.StartsWith("M") 'manuelle nr.      
                                    strKI_Flag = "M"
                                    strKunden_InteressentenNr = strKunden_InteressentenNr.Substring(1)
                                    ' The manual tree has no number level: the path goes straight
                                    ' from "Manuell" to the repair or project folder.
                                    strDestFolder = DokuPath & "Manuell" & strRepFlag & instPhoto.PrjNr & "\Bilder\" & instPhoto.AufnahmeDatum.ToString("dd.MM.yy") & "\"
                                Case Else
                                    strDestFolder = DokuPath & "Kunden\" & strKunden_InteressentenNr & strRepFlag & instPhoto.PrjNr & "\Bilder\" & instPhoto.AufnahmeDatum.ToString("dd.MM.yy") & "\"
                            End Select

                            ' CreateDirectory also creates any missing parent folders, so the
                            ' whole customer, project and date chain appears at once.
                            If Not IO.Directory.Exists(strDestFolder) Then
                                IO.Directory.CreateDirectory(strDestFolder)
                            End If

                            ' The DMS steps run only when the WinArchivDMS module is licensed.
                            ' Otherwise the photo goes straight to the file copy below.
                            If AppSettings.Lizenzierung.IstModulAktiviert(EnumModul.WinArchivDMS) Then

                                ' The document number is "R" or "P" followed by PrjNr, for example
                                ' "P77". The voice memo description below removes that first
                                ' character again with Mid(strDokNr, 2).
                                Dim strDokNr As String = If(instPhoto.Reparatur, "R", "P") & instPhoto.PrjNr
                                Dim strDokArt As String = If(instPhoto.Reparatur, "Reparatur", "Projekt") & "-Bild"

                                AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr, instPhoto.ImageFilePath, "I54", strDokArt, instPhoto.Notizen, "", strDokNr,
                                If(String.Equals(strKI_Flag, "K"), strKunden_InteressentenNr, ""),
                                If(String.Equals(strKI_Flag, "L"), strKunden_InteressentenNr, ""),
                                If(String.Equals(strKI_Flag, "A"), strKunden_InteressentenNr, ""),
                                If(String.Equals(strKI_Flag, "I"), strKunden_InteressentenNr, ""),
                                If(String.Equals(strKI_Flag, "S"), strKunden_InteressentenNr, ""),
                                "", "", instPhoto.AufnahmeDatum, "", instPhoto.AufnahmeDatum.ToString("dd.MM.yy"), "", "", "")

                                ' Errors are detected through DokuMan.LastError, not through an
                                ' exception. On failure the photo is left in place, because
                                ' Continue For skips the copy, delete and DB update below.
                                If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                                    mstrProtocol &= vbCrLf & "Speichern des Bildes in WinArchivDMS fehlgeschlagen: " & AppSettings.DokuMan.LastError & " (Bild: " & strBildName & ", Projekt: " & instPhoto.PrjNr & ", Aufnahmedatum: " & instPhoto.AufnahmeDatum.ToString("dd.MM.yyyy HH:mm") & ")"
                                    Continue For
                                Else
                                    ' The voice memo is a .m4a file with the image's base name in
                                    ' the same source folder.
                                    Dim strM4A_SourceFile As String = IO.Path.GetDirectoryName(instPhoto.ImageFilePath) & "\" & IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".m4a"
                                    If IO.File.Exists(strM4A_SourceFile) Then

                                        AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr, strM4A_SourceFile, "I52", "Sprachnotiz", If(instPhoto.Reparatur, "ReparaturNr.: ", "ProjektNr.: ") & Mid(strDokNr, 2) & " " & strSuchbegriff, "", strDokNr,
                                        If(String.Equals(strKI_Flag, "K"), strKunden_InteressentenNr, ""),
                                        If(String.Equals(strKI_Flag, "L"), strKunden_InteressentenNr, ""),
                                        If(String.Equals(strKI_Flag, "A"), strKunden_InteressentenNr, ""),
                                        If(String.Equals(strKI_Flag, "I"), strKunden_InteressentenNr, ""),
                                        If(String.Equals(strKI_Flag, "S"), strKunden_InteressentenNr, ""),
                                        "", "", instPhoto.AufnahmeDatum, "", instPhoto.AufnahmeDatum.ToString("dd.MM.yy"), "", "", "")

                                        ' If the memo fails, the image has already been archived
                                        ' in the DMS but Continue For skips the file copy. The
                                        ' photo, its .META and the memo stay in the source folder.
                                        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                                            mstrProtocol &= vbCrLf & "Speichern der Sprachnotiz in WinArchivDMS fehlgeschlagen: " & AppSettings.DokuMan.LastError & " (Sprachnotiz: " & IO.Path.GetFileName(strM4A_SourceFile) & ", Projekt: " & instPhoto.PrjNr & ", Aufnahmedatum: " & instPhoto.AufnahmeDatum.ToString("dd.MM.yyyy HH:mm") & ")"
                                            Continue For
                                        End If
                                    End If

                                End If
                            End If


                            ' The notes and GPS text are written as side files with the image's
                            ' base name. An existing file of that name is overwritten.
                            If Not instPhoto.Notizen = String.Empty Then
                                IO.File.WriteAllText(strDestFolder & IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".PHOAPP", instPhoto.Notizen)
                            End If
                            If Not instPhoto.GPS = String.Empty Then
                                IO.File.WriteAllText(strDestFolder & IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".GPS", instPhoto.GPS)
                            End If


                            Dim strM4A_File As String = IO.Path.GetDirectoryName(instPhoto.ImageFilePath) & "\" & IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".m4a"
                            If IO.File.Exists(strM4A_File) Then

                                ' Memos go to a sibling folder of Bilder with the same date, for
                                ' example ...\P77\Sprachnotizen\05.03.24\.
                                Dim strSNFolder As String = strDestFolder.Replace("\Bilder\", "\Sprachnotizen\")
                                If Not IO.Directory.Exists(strSNFolder) Then
                                    IO.Directory.CreateDirectory(strSNFolder)
                                End If
                                strSNFolder &= IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".m4a"
                                ' An existing memo in the destination is kept, and the source memo
                                ' is deleted either way.
                                If Not IO.File.Exists(strSNFolder) Then
                                    IO.File.Copy(strM4A_File, strSNFolder)
                                End If

                                IO.File.Delete(strM4A_File)
                            End If

                            'Bild in Bilderordner kopieren
                            If Not IO.File.Exists(strDestFolder & strBildName) Then
                                ' The copy happens only when no file of that name exists yet. The
                                ' source image below is deleted in both cases, so an earlier file
                                ' with the same name is the one that stays.
                                IO.File.Copy(instPhoto.ImageFilePath, strDestFolder & strBildName)
                            End If

                            'Sourcebilder löschen
                            IO.File.Delete(instPhoto.ImageFilePath)

                            ' The .META sidecar read in GetPhotos is removed after the image, so
                            ' nothing is left behind in the import folder.
                            Dim strMetaFile As String = IO.Path.GetDirectoryName(instPhoto.ImageFilePath) & "\" & IO.Path.GetFileNameWithoutExtension(instPhoto.ImageFilePath) & ".META"
                            If IO.File.Exists(strMetaFile) Then
                                IO.File.Delete(strMetaFile)
                            End If
                            mstrProtocol &= vbCrLf & "Bild: " & strBildName & " (Projekt: " & instPhoto.PrjNr & ") in Ordner: " & strDestFolder & " kopiert."

                            'Info in DB aktualisieren
                            Dim iInfo As ImportInfoBild = SynchroData.GetDataImportInfoBild(instPhoto.ImageFilePath)
                            ' The import record is looked up by the original source path, which is
                            ' still the key even though that file was just deleted. No record
                            ' means no DB update.
                            If Not IsNothing(iInfo) Then

                                iInfo.PrjNr = instPhoto.PrjNr
                                With iInfo

                                    .PrjSuchbegriff = If(String.IsNullOrEmpty(strSuchbegriff), "(ohne Suchbegriff)", strSuchbegriff)
                                    .Reparatur = instPhoto.Reparatur    ' bisher nicht gesetzt [23.01.2025]
                                    .KundeNr = strKunden_InteressentenNr
                                    .KundeName = strKundenname

                                    ' FileName is updated to the new location, and the record is
                                    ' saved again under its old path key.
                                    .FileName = strDestFolder & strBildName
                                    SynchroData.UpdateDataImportInfoBild(instPhoto.ImageFilePath, iInfo)
                                End With


                            End If

                            'Variante "In Kundendoku verschieben"
                        Else
                            ' A matched project without a customer or prospect number is not
                            ' moved. Only this protocol line records it.
                            mstrProtocol &= vbCrLf & "Projekt: " & instPhoto.PrjNr & " ist keinem Kunden bzw. Interessenten zugeordnet."
                        End If
                    End If

                End If

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            mstrProtocol &= vbCrLf & "Fehler: " & ex.Message
        Finally
            ' The protocol is written once, whether the loop finished or ended with an exception.
            Protokoll.WriteProtokoll(mstrProtocol)
        End Try
    End Sub
    ''' <summary>
    ''' Resets every photo to unassigned, and Rebind refreshes the grid so it shows the changed
    ''' values.
    ''' </summary>
    Private Sub hypAuswahlLöschen_Click(sender As Object, e As RoutedEventArgs) Handles hypAuswahlLöschen.Click
        For Each item As Photo In CType(Me.radgrdFotoÜbersicht.ItemsSource, ObjectModel.ObservableCollection(Of Photo))
            item.PrjNr = "kein Projekt"
            item.Reparatur = False
        Next
        Me.radgrdFotoÜbersicht.Rebind()
    End Sub

    ''' <summary>
    ''' The search columns are PrjNr, Suchbegriff and RepYesNo from the Projekt items. Only one row
    ''' can be selected.
    ''' </summary>
    Private Sub Event_radbtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSearch.Click
        Try
            Dim lisFields As New List(Of FindListUserControl.FieldInfo)
            lisFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            lisFields.Add(New FindListUserControl.FieldInfo With {.FieldName = "RepYesNo", .Header = " Reparatur ", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})

            ' The projects are passed as a list of Object, so the result has to be cast back to
            ' Projekt.
            Dim lisResults As List(Of Object) = FindList.ShowFindList(Me._Projekte.OfType(Of Object)().ToList,
                                                                      lisFields,
                                                 "Auswahl VelveLor-Projekte...",
                                                 SelectionMode.Single,
                                                 True,
                                                 "",
                                                 "Info: ...",
                                                 1000,
                                                 600,
                                                 False,
                                                 False,
                                                 "",
                                                 Nothing,
                                                 False)
            ' An empty result, for example when the search is cancelled, keeps the previous
            ' selection and leaves the all-photos link unchanged.
            If lisResults.Count > 0 Then
                Me._ProjektSelected = CType(lisResults(0), Projekt)
                ' Shows PrjNr alone, or, for example, "P77 (Neubau)" when a search term exists.
                Me.txbProjektInfo.Text = _ProjektSelected.PrjNr &
                    If(String.IsNullOrEmpty(_ProjektSelected.Suchbegriff), String.Empty, " (" & _ProjektSelected.Suchbegriff & ")")
                Me.hypProjektAlleBilder.IsEnabled = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for a row button whose Tag holds that row's ImageFilePath. It assigns the selected
    ''' project to that photo and moves the grid selection to the next row.
    ''' </summary>
    Private Sub Event_btnPrjSelect_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is Telerik.Windows.Controls.RadButton Then

                If IsNothing(Me._ProjektSelected) Then
                    MessageBox.Show("Bitte wählen Sie zunächst ein Projekt bzw. eine Reparaturauftrag aus.", "Projektauswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                ' The photo is found by comparing the Tag with ImageFilePath, which works because
                ' each path identifies one photo.
                Dim strSenderTag As String = CStr(CType(sender, Telerik.Windows.Controls.RadButton).Tag)
                Dim instCol As ObjectModel.ObservableCollection(Of Photo) = CType(Me.radgrdFotoÜbersicht.ItemsSource, ObjectModel.ObservableCollection(Of Photo))
                Dim currentRecord As Photo = instCol.FirstOrDefault(Function(fc) fc.ImageFilePath = strSenderTag)
                If Not IsNothing(currentRecord) Then
                    currentRecord.PrjNr = _ProjektSelected.PrjNr
                    currentRecord.Reparatur = Me._ProjektSelected.Reparatur

                End If

                With Me.radgrdFotoÜbersicht
                    .Rebind()

                    'nachfolgenden selektieren
                    Dim selectedIndex As Integer = 0
                    ' Finds the position of the edited photo and steps one row further, unless it
                    ' is the last row. Example: with five photos and the third edited,
                    ' selectedIndex ends at 3, so the fourth photo is selected. For the fifth
                    ' photo it stays at 4.
                    For Each item In instCol
                        If item Is currentRecord Then
                            If selectedIndex < instCol.Count - 1 Then
                                selectedIndex += 1
                            End If
                            Exit For
                        End If
                        selectedIndex += 1
                    Next
                    Dim nextItem As Photo = instCol(selectedIndex)
                    ' Selecting and scrolling to the next row lets the user assign photos in order
                    ' without searching the grid.
                    .SelectedItem = nextItem
                    .ScrollIntoView(nextItem)


                End With
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the current project to every photo at once. Single photos can then be changed again
    ''' with the row buttons or reset with the clear link.
    ''' </summary>
    Private Sub Event_hypProjektAlleBilder_Click(sender As Object, e As RoutedEventArgs) Handles hypProjektAlleBilder.Click
        Try
            If Not IsNothing(Me._ProjektSelected) Then
                For Each item As Photo In CType(Me.radgrdFotoÜbersicht.ItemsSource, ObjectModel.ObservableCollection(Of Photo))
                    item.PrjNr = _ProjektSelected.PrjNr
                    item.Reparatur = Me._ProjektSelected.Reparatur
                Next
                Me.radgrdFotoÜbersicht.Rebind()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
