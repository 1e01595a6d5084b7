' Code-behind for a photo viewer that shows the photos of a PhotoViewerViewModel, taken from
' DataContext, in a paged tile or grid view. On Loaded it reads stored notes from the database and
' copies them onto the matching photos. When a note box loses focus with changed text, the note is
' written back. Both database calls build the same keys from the ArchivMember and the current
' customer in AppSettings, so ArchivMember must be assigned before the control loads. Side files
' next to a photo, a .GPS file for the map and an .M4A voice note, are found by rewriting the
' photo path.
Imports Common.Metro.Ctrl
Imports System.Windows.Controls
Imports System.IO
Imports WinArchivData.ProjektData
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports System.ComponentModel
Imports Telerik.Windows.Controls.Map

Public Class PhotoViewer

#Region "Declarations"
''' <summary>
''' Set through the write-only ArchivMember property and read when notes are loaded and saved; it
''' must be assigned before Loaded fires.
''' </summary>
Private _ArchivMember As ArchivMember

''' <summary>
''' Text of the note box when it got focus; LostFocus compares against it to skip unchanged notes.
''' One field serves all note boxes because only one can hold focus at a time.
''' </summary>
Private _strNotizTemp As String = ""
#End Region

#Region "Properties"

Public WriteOnly Property ArchivMember As ArchivMember
    Set(value As ArchivMember)
        _ArchivMember = value
    End Set
End Property

''' <summary>
''' Returns Nothing when DataContext is not a PhotoViewerViewModel; handlers that use it then throw
''' and end in their Catch.
''' </summary>
Public ReadOnly Property VM As ViewModels.PhotoViewerViewModel
    Get
        Return TryCast(Me.DataContext, ViewModels.PhotoViewerViewModel)
    End Get
End Property
#End Region

#Region "Events"


Private Sub Evt_btnMap_Click(sender As Object, e As RoutedEventArgs)
    Try
        If TypeOf sender Is Button Then
            Dim bolFileFound As Boolean = False
            ' The path is upper-cased so the extension checks ignore case; the DataContext of the
            ' button is the DocuInfo of its photo.
            Dim strMapFilename As String = CType(CType(sender, FrameworkElement).DataContext, WinArchivData.DocuInfo).FullName.ToUpper
            ' Only JPG and PNG photos get a GPS lookup: the last three characters are swapped,
            ' e.g. C:\X\IMG1.JPG becomes C:\X\IMG1.GPS.
            If strMapFilename.EndsWith(".JPG") Or strMapFilename.ToUpper.EndsWith(".PNG") Then
                'Wenn eine GPS-Datei mit dem gleichen Filename vorhanden ist, dann die Karte anzeigen...
                strMapFilename = strMapFilename.Substring(0, strMapFilename.Length - 3) & "GPS"
                If IO.File.Exists(strMapFilename) Then
                    bolFileFound = True
                    SetMapLocation(strMapFilename)
                Else
                    ' Without GPS data the map column gets zero star width, so the photos take the
                    ' full width.
                    SetColwidth(100, 0)
                End If
            End If
            ' Also reached for files that are not JPG or PNG, which skip the lookup.
            If Not bolFileFound Then
                MessageBox.Show("Für dieses Bild liegen keine GPS-Daten vor.", "Karte anzeigen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_btnSound_Click(sender As Object, e As RoutedEventArgs)
    ' Voice notes live in a parallel folder: each \BILDER\ segment of the photo path is replaced
    ' by \SPRACHNOTIZEN\.
    Const strBilder As String = "\BILDER\"
    Const strSprachnotizen As String = "\SPRACHNOTIZEN\"
    Try
        If TypeOf sender Is Button Then
            Dim bolFileFound As Boolean = False
            Dim strMapFilename As String = CType(CType(sender, FrameworkElement).DataContext, WinArchivData.DocuInfo).FullName.ToUpper
            If strMapFilename.EndsWith(".JPG") Or strMapFilename.ToUpper.EndsWith(".PNG") Then
                If strMapFilename.Contains(strBilder) Then
                    ' E.g. D:\A\BILDER\P1.JPG becomes D:\A\SPRACHNOTIZEN\P1.M4A after this
                    ' replacement and the extension swap below; paths without \BILDER\ are not
                    ' searched.
                    strMapFilename = strMapFilename.Replace(strBilder, strSprachnotizen)
                    'Wenn eine Sound-Datei mit den gleichen Filename vorhanden ist, dann diese abspielen...
                    strMapFilename = strMapFilename.Substring(0, strMapFilename.Length - 3) & "M4A"
                    If IO.File.Exists(strMapFilename) Then
                        bolFileFound = True

                        ' Passing the quoted path to explorer opens the file in its associated
                        ' application; the quotes keep paths with spaces intact.
                        System.Diagnostics.Process.Start("explorer", """" & strMapFilename & """")
                    End If
                End If
            End If
            If Not bolFileFound Then
                MessageBox.Show("Für dieses Bild liegt keine Sprachnotiz vor.", "Sprachnotiz abspielen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub


Private Sub Evt_PhotoViewer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
        ' Notes are read once the tile view is set up; both steps run on every Loaded event.
        InitControls()
        GetNotizenFromDatabase()

    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub


Private Sub Evt_radbtnPhotoNext(sender As Object, e As RoutedEventArgs)
    Try
        ' No bounds check here; the new index goes straight to the view model.
        SetPageIndex(VM.PageIndex + 1)
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_radbtnPhotoPrev_Click(sender As Object, e As RoutedEventArgs)
    Try
        SetPageIndex(VM.PageIndex - 1)

    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_radbtnShowGridView_Click(sender As Object, e As RoutedEventArgs)
    Try
        VM.ViewMode = ViewModels.EnumViewMode.GridView
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_radbtnShowTileView_Click(sender As Object, e As RoutedEventArgs)
    Try
        VM.ViewMode = ViewModels.EnumViewMode.TileView
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_RadTileViewItem_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
    Try
        If TypeOf sender Is Telerik.Windows.Controls.RadTileViewItem Then
            ' Unlike the button handlers, the path keeps its case and any file type is opened if
            ' it exists.
            Dim strFilename As String = CType(CType(sender, FrameworkElement).DataContext, WinArchivData.DocuInfo).FullName
            If IO.File.Exists(strFilename) Then

                System.Diagnostics.Process.Start("explorer", """" & strFilename & """")
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub Evt_txtNotiz_GotFocus(sender As Object, e As RoutedEventArgs)
    Try
        _strNotizTemp = CType(sender, TextBox).Text
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub
Private Sub Evt_txtNotiz_LostFocus(sender As Object, e As RoutedEventArgs)
    Try
        Dim _myTextBox As TextBox = CType(sender, TextBox)

        'Den Text nur dann updaten, wenn er verändert wurde...
        If Not _myTextBox.Text = _strNotizTemp Then
            'Dokument-Name auslesen und Text sichern...

            Dim Dateiname As String = CType(CType(sender, FrameworkElement).DataContext, WinArchivData.DocuInfo).FullName
            Dim strError As String = String.Empty
            Dim strPrjRepNr As String
            ' The project key is R when Reparatur is true, otherwise P, followed by PrjRepNr, e.g.
            ' 1234 with Reparatur False gives P1234. An empty PrjRepNr gives an empty key. This is
            ' the same rule as in GetNotizenFromDatabase, so saved and loaded notes match.
            If Not String.IsNullOrEmpty(_ArchivMember.PrjRepNr) Then
                strPrjRepNr = If(_ArchivMember.Reparatur, "R", "P") & _ArchivMember.PrjRepNr
            Else
                strPrjRepNr = String.Empty
            End If
            ' The address key is AdressArt followed by KundenNr, or empty when there is no
            ' KundenNr.
            Dim strAdressNr As String = If(String.IsNullOrEmpty(AppSettings.Kunde.KundenNr), String.Empty, AppSettings.Kunde.AdressArt & AppSettings.Kunde.KundenNr)
            ' Failure comes back through the return value, with the reason filled into strError by
            ' reference; the note is trimmed before saving.
            If Not SetDataBilder(strPrjRepNr, strAdressNr, Dateiname, _myTextBox.Text.Trim, strError) Then
                MessageBox.Show("Beim Sichern der Bild-Notiz in der Datenbank ist folgender Fehler aufgetreten: " & vbNewLine & strError, "Bild-Notiz speichern...", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub


#End Region

#Region "Methods"
Private Sub GetNotizenFromDatabase()
    Try
        Dim strPrjRepNr As String
        If Not String.IsNullOrEmpty(_ArchivMember.PrjRepNr) Then
            strPrjRepNr = If(_ArchivMember.Reparatur, "R", "P") & _ArchivMember.PrjRepNr
        Else
            strPrjRepNr = String.Empty
        End If
        Dim strAdressNr As String = If(String.IsNullOrEmpty(AppSettings.Kunde.KundenNr), String.Empty, AppSettings.Kunde.AdressArt & AppSettings.Kunde.KundenNr)
        Dim strError As String = ""
        ' Errors are reported through strError rather than by an exception, so strError is checked
        ' before the DataSet is used.
        Dim dsBilder As DataSet = GetDataBilder(strPrjRepNr, strAdressNr, strError)

        If Not String.IsNullOrEmpty(strError) Then
            Const strMsg As String = "Fehler beim Lesen der Bild-Daten aus der Datenbank"
            Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine + vbNewLine + strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        Else
            If Not IsNothing(dsBilder) Then
                For Each pic In VM.Photos
                    ' Single quotes are doubled so a name like O'Neil.jpg stays a valid literal in
                    ' the DataTable filter.
                    Dim di() As DataRow = dsBilder.Tables(0).Select("Dateiname = '" & pic.FullName.Replace("'", "''") & "'")
                    ' Only the Notizen of the first matching row is used, and DBNull becomes an
                    ' empty string; photos without a row keep their current note.
                    If di.Count > 0 Then
                        pic.Note = If(IsDBNull(di(0).Item("Notizen")), "", di(0).Item("Notizen").ToString)
                    End If
                Next
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try


End Sub

Private Sub InitControls()
    Try
        Me.radtviBilder.ColumnsCount = 0

    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

''' <summary>
''' The values are star weights, so only their ratio counts: (100, 0) hides the map and (50, 50)
''' splits the width evenly.
''' </summary>
Private Sub SetColwidth(pdblColWidthPhotos As Integer, pdblColWidthMap As Integer)
    Try
        colPhotos.Width = New System.Windows.GridLength(pdblColWidthPhotos, GridUnitType.Star)
        colMap.Width = New System.Windows.GridLength(pdblColWidthMap, GridUnitType.Star)
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

Private Sub SetMapLocation(pstrGPSFilename As String)
    Try
        Dim dblLatitude As Double = 0
        Dim dblLongitude As Double = 0
        If File.Exists(pstrGPSFilename) Then
            Dim sr As New StreamReader(pstrGPSFilename)
            Dim strContent As String = sr.ReadToEnd
            sr.Close()
            ' The whole file is expected to be latitude|longitude; any other shape leaves the map
            ' and layout unchanged.
            Dim arrLatLong() As String = strContent.Split("|"c)
            If arrLatLong.Length = 2 Then
                'Der String sollte aus zwei Teilen bestehen...
                If Double.TryParse(arrLatLong(0), dblLatitude) Then
                    'Latitude erfasst...
                    If Double.TryParse(arrLatLong(1), dblLongitude) Then
                        ' Location is a structure, so its fields can be set without New.
                        Dim pt As Location
                        pt.Latitude = dblLatitude
                        pt.Longitude = dblLongitude
                        With GeoMapGPS
                            ' The map keeps a single marker: the old item is cleared before the
                            ' new one is added.
                            .itemCollection.Clear()
                            Dim geoitItem As New GeoMapItem With {.Title = String.Empty, .Location = pt}
                            .itemCollection.Add(geoitItem)
                            .radmap.Center = pt
                            .radmap.ZoomLevel = 19
                        End With

                        SetColwidth(50, 50)
                        ' Coordinates are shown with four decimals, e.g. 48.123456 becomes
                        ' 48.1235, using the culture's separator.
                        lblAufnahmeort.Content = "Aufnahmeort (Breitengrad: " & pt.Latitude.ToString("0.0000") & " - Längengrad: " & pt.Longitude.ToString("0.0000") & ")"
                    End If
                End If
            End If
        End If
    Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
    End Try
End Sub

''' <summary>
''' Setzt die gewählte Seite der Bilder
''' </summary>
''' <param name="pintPageIndex">Gewählter Index</param>
''' <remarks></remarks>
Private Sub SetPageIndex(pintPageIndex As Integer)
    Try
        ' Selection is off while the page changes and is restored in Finally even if setting
        ' PageIndex throws; the exception itself is left to the calling click handler.
        radtviBilder.IsSelectionEnabled = False
        VM.PageIndex = pintPageIndex
    Finally
        radtviBilder.IsSelectionEnabled = True
    End Try
End Sub

#End Region


End Class
