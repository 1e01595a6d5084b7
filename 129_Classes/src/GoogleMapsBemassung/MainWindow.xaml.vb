' Lets the user measure distances on a satellite Google map and save them as dimension lines, plus
' a picture of the map, for the address, customer and site held in AppSettings. When the window
' loads, it starts the map component and wires the event handlers, restores saved layout and reads
' existing lines from the database. Once the map reports it is ready, the handler creates the
' helper, configures the map and geocodes the view model's address. Geocoding completion centres
' the map and draws a PinLine for each loaded line. While measuring is on, map clicks build new
' lines in pairs, with CurrentPinLine holding the unfinished one between the first and second
' click. Accepting exports the map area to a JPEG, stores the image and lines through the view
' model, and closes the window.
Imports Common.VB.Classes
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports Common.VB.UI
Imports Calvobex.GoogleMap
Imports Calvobex.GoogleMap.Cultures
Imports Calvobex.GoogleMap.Events
Imports Calvobex.GoogleMap.CalvobexData
Imports Calvobex.GoogleMap.Geocodings
Imports Calvobex.GoogleMap.Geocodings.Results
Imports Calvobex.GoogleMap.Geocodings.Requests
Imports Calvobex.GoogleMap.GeoData
Imports Calvobex.GoogleMap.Features.Markers
Imports GoogleMapsBemassung.Classes
Imports GoogleMapsBemassung.Classes.EventArgs
Imports GoogleMapsBemassung.Classes.CALVOBEX
Imports GoogleMapsBemassung.Classes.Entities
Imports GoogleMapsBemassung.ViewModels
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Media.Imaging
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.IO

Namespace GoogleMapsBemassung
Class MainWindow

    ' Properties
#Region "Properties"

    ''' <summary>
    ''' Holds the line whose first pin has been placed but whose second has not yet been clicked;
    ''' Nothing means the next measuring click starts a new line.
    ''' </summary>
    Private Property CurrentPinLine As PinLine

    ''' <summary>
    ''' Assigned through its backing field only in the map-initialized handler, so it is Nothing
    ''' until the map has reported ready.
    ''' </summary>
    Private ReadOnly Property CalvobexGoogleMapHelper As CalvobexGoogleMapHelper

    Private ReadOnly Property ViewStateManager As New ViewStateManager

    ''' <summary>
    ''' Reads the window's DataContext, which must therefore be a MainWindowViewModel before any
    ''' handler uses VM.
    ''' </summary>
    Private ReadOnly Property VM As MainWindowViewModel
        Get
            Return Me.DataContext
        End Get
    End Property

#End Region

    ' Construction and Initializing
#Region "Construction and Initializing"

    Public Sub New()

        Me.InitializeComponent()

    End Sub

    ' Public
#Region "Public"

    ''' <summary>
    ''' Used as the key prefix under which every view state of this window is stored and restored.
    ''' </summary>
    Public ReadOnly Property WindowName As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

#End Region

    ' Eventhandler
#Region "Eventhandler"

    Private Sub Evt_btnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles btnAbbrechen.Click

        Try

            Close()

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Errors are reported but the close is not cancelled, so the window still closes if saving
    ''' view state or releasing connections fails.
    ''' </summary>
    Private Sub Evt_MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        Try

            ' ViewState speichern
            ViewStateManager.StoreViewState(Me)

            ' Übrig gebliebene Datenbankverbindungen freigeben
            AppSettings.Instance.DataAccess.DisposeAllJETDBConnections()

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' Controls initialisieren
            InitControls()

            ' ViewStateManager initialisieren
            InitViewStateManager()

            ' ViewState wiederherstellen
            ViewStateManager.RestoreViewState(Me)

            ' Model initialisieren
            Dim app As AppSettings = AppSettings.Instance
            ' Lines read here have no PinLine yet; they get drawn when geocoding completes.
            VM.BemassungsLinienAusDBEinlesen(app.AdressArt, app.KundenNr, app.BaustellenNr)

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Starts editing as soon as a cell becomes current, so one click is enough to change a value;
    ''' NewCell is Nothing when the grid loses its current cell, and then nothing is edited.
    ''' </summary>
    Private Sub Evt_radgrdLeistungen_CurrentCellChanged(sender As Object, e As GridViewCurrentCellChangedEventArgs) Handles radgrdLinien.CurrentCellChanged

        Try

            If (IsNothing(e.NewCell) = False) Then

                radgrdLinien.BeginEdit()

            End If

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

#End Region

    ' Private
#Region "Private"

    Private Sub InitControls()

        Try

            Const LICENSE_KEY As String = "YOUR_CALVOBEX_GOOGLEMAP_LICENSE_KEY"
            Const API_KEY As String = "YOUR_GOOGLE_MAPS_API_KEY"

            ' Statischen Konstruktor der CALVOBEX-GoogleMap-Komponente aufrufen
            Map.Initialize(ECultureType.GERMAN_GERMANY, LICENSE_KEY, API_KEY, "", Nothing)

            ' EventHandler hinzufügen
            RemoveHandler CalvobexGoogleMap.MapInitialized, AddressOf Evt_CalvobexGoogleMap_MapInitialized
            ' Each AddHandler is preceded by a RemoveHandler, so running InitControls again, for
            ' example on a second Loaded event, leaves exactly one subscription per event.
            AddHandler CalvobexGoogleMap.MapInitialized, AddressOf Evt_CalvobexGoogleMap_MapInitialized
            RemoveHandler CalvobexGoogleMap.MapMouseClick, AddressOf Evt_CalvobexGoogleMap_MapMouseClick
            AddHandler CalvobexGoogleMap.MapMouseClick, AddressOf Evt_CalvobexGoogleMap_MapMouseClick
            RemoveHandler CalvobexGoogleMap.GeocodingCompleted, AddressOf Evt_CalvobexGoogleMap_MapGeocodingCompleted
            AddHandler CalvobexGoogleMap.GeocodingCompleted, AddressOf Evt_CalvobexGoogleMap_MapGeocodingCompleted
            RemoveHandler VM.LineSelectionChanged, AddressOf Evt_VM_LineSelectionChanged
            AddHandler VM.LineSelectionChanged, AddressOf Evt_VM_LineSelectionChanged

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Must run before RestoreViewState in the Loaded handler, since restoring only covers the view
    ''' states registered here: window, map grid and lines grid.
    ''' </summary>
    Private Sub InitViewStateManager()

        Try

            With ViewStateManager.ViewStates

                .Add(New WindowViewState(WindowName, AppSettings.Instance.UserSettings))
                .Add(New GridViewState(WindowName, grdMap.Name, AppSettings.Instance.UserSettings))
                .Add(New RadGridViewViewState(WindowName, Me.radgrdLinien.Name, AppSettings.Instance.UserSettings))

            End With

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

#End Region

    Private Async Sub Evt_btnBemassung_Click(sender As Object, e As RoutedEventArgs) Handles btnBemassung.Click

        Try

            ' Toggles measuring; switching it off while a line has only its first pin removes that
            ' half-finished line from the map.
            VM.BemassungLaeuft = Not VM.BemassungLaeuft

            If VM.BemassungLaeuft = False AndAlso IsNothing(CurrentPinLine) = False Then

                Await CalvobexGoogleMapHelper.RemovePinLineAsync(Me.CurrentPinLine)
                CurrentPinLine = Nothing

            End If

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    Private Async Sub Evt_btnUebernehmen_Click(sender As Object, e As RoutedEventArgs) Handles btnUebernehmen.Click

        Try

            Dim app As AppSettings = AppSettings.Instance

            Dim tempPath As String = PathHelper.GetTempPath

            If (Directory.Exists(tempPath) = False) Then Directory.CreateDirectory(tempPath)

            ' The map snapshot goes to a fixed temp file name, which is deleted first so each
            ' accept writes a fresh file.
            Dim tempFile As String = IO.Path.Combine(tempPath, "GoogleMapsBemassung.jpg")

            If File.Exists(tempFile) Then

                File.Delete(tempFile)

            End If

            Dim bmpSource As BitmapImage = Await Me._CalvobexGoogleMap.GetMapImageAsync


            Dim encoder As JpegBitmapEncoder = New JpegBitmapEncoder

            encoder.Frames.Add(BitmapFrame.Create(bmpSource))

            Using stream As FileStream = New FileStream(tempFile, FileMode.Create)

                encoder.Save(stream)

            End Using

            Dim screenShot As New BitmapImage
            screenShot.BeginInit()
            ' OnLoad reads the file completely during EndInit, so the file is not held open
            ' afterwards, and IgnoreImageCache forces a fresh read even though the URI is the same
            ' on every accept.
            screenShot.CacheOption = BitmapCacheOption.OnLoad
            screenShot.CreateOptions = BitmapCreateOptions.IgnoreImageCache
            screenShot.UriSource = New Uri(tempFile)
            screenShot.EndInit()
            Me.imgScreenShot.Source = screenShot
            ' The live map is swapped for its still copy while grdMap is exported; the outer
            ' Finally swaps back whether or not the export succeeds.
            Me.CalvobexGoogleMap.Visibility = Visibility.Collapsed
            Me.imgScreenShot.Visibility = Visibility.Visible

            Directory.CreateDirectory(app.BildPfad)

            Dim imageCaption As String = "GoogleMapsBemassung"
            ' For example, BaustellenNr 17 gives GoogleMapsBemassungB17.jpg, while 0 or less gives
            ' GoogleMapsBemassung.jpg.
            If app.BaustellenNr > 0 Then imageCaption &= "B" & app.BaustellenNr.ToString

            imageCaption &= ".jpg"

            Dim imageFile As String = IO.Path.Combine(app.BildPfad, imageCaption)

            If File.Exists(imageFile) Then File.Delete(imageFile)

            Dim currentBackground As Brush = grdMap.Background
            ' The grid is exported with a white background, and the inner Finally restores the
            ' previous brush even if the export throws.
            grdMap.Background = Brushes.White

            Try

                'Bild erstellen
                grdMap.ExportToImage(imageFile, New JpegBitmapEncoder)

            Finally

                grdMap.Background = currentBackground

            End Try

            ' The image is stored before the lines, and the window closes only if both succeed; on
            ' any exception it stays open with the live map visible again.
            VM.BildInDBSpeichern(app.AdressArt, app.KundenNr, app.BaustellenNr, imageFile)

            'Linien in Db speichern

            VM.BemassungsLinienInDBSpeichern(app.AdressArt)

            Me.Close()

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        Finally

            Me.imgScreenShot.Visibility = Visibility.Collapsed
            Me.CalvobexGoogleMap.Visibility = Visibility.Visible

        End Try

    End Sub

    Private Async Sub Evt_btnLoeschen_Click(sender As Object, e As RoutedEventArgs) Handles btnLoeschen.Click

        Try

            ' Two separate checks: no lines at all gives a warning, lines present but none ticked
            ' gives a hint.
            If VM.Lines.Count = 0 Then

                'keine linie in der Liste vorhanden -> abbruch
                Dialogservice.Instance.ShowMsg("Es sind noch keine Linien vorhanden!",
                                    "Linien löschen",
                                    MsgButton.OK, MsgImage.Exclamation)
                Exit Sub

            End If

            Dim selectedLines As List(Of BemassungsLinieViewModel) = VM.SelectedLines

            If selectedLines.Count = 0 Then

                Dialogservice.Instance.ShowMsg("Bitte haken Sie in der Liste die zu löschenden Linien an.",
                                    "Linien löschen",
                                    MsgButton.OK, MsgImage.Information)


                Exit Sub

            End If

            Try

                ' Lines are only marked: untick Auswahl and set IsDeleted. They stay in VM.Lines,
                ' and their map drawing is removed; Rebind then refreshes the grid with these
                ' flags.
                For Each vM_Line As BemassungsLinieViewModel In selectedLines

                    Await CalvobexGoogleMapHelper.RemovePinLineAsync(vM_Line.PinLine)

                    vM_Line.Auswahl = False
                    vM_Line.IsDeleted = True


                Next

                radgrdLinien.Rebind()

            Catch ex As Exception

                Dialogservice.Instance.ShowErr(ex)

            End Try

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Raised by the geocoding of VM.Adresse started when the map became ready; an empty result
    ''' list skips the centre pin but still draws the lines.
    ''' </summary>
    Private Async Sub Evt_CalvobexGoogleMap_MapGeocodingCompleted(sender As Object, e As GeocodingCompletedRoutedEventArgs)

        Try

            If IsNothing(e.Results) = False Then

                Dim result As GeocoderResult = e.Results.FirstOrDefault

                If IsNothing(result) = False AndAlso IsNothing(result.Geometry) = False AndAlso IsNothing(result.Geometry.Location) = False Then

                    Await CalvobexGoogleMap.SetMapCenterAsync(result.Geometry.Location.Lat, result.Geometry.Location.Lng)

                    ' Adresse in Karte anzeigen
                    Await CalvobexGoogleMapHelper.AddPinAsync(result.Geometry.Location, CalvobexColor.Red, "C")

                End If

                ' Only lines without a PinLine are drawn, so a second geocoding result does not
                ' draw existing lines twice.
                For Each vm_line As BemassungsLinieViewModel In VM.Lines

                    If IsNothing(vm_line.PinLine) = False Then

                        Continue For

                    End If
                    Dim createdPinLine As PinLine = Nothing

                    ' An index above 0 means the point was stored; the start point always opens a
                    ' new PinLine, and the end point opens one only when there was no start point,
                    ' otherwise it joins the start's line.
                    If vm_line.StartpunktIndex > 0 Then

                        createdPinLine = Await CalvobexGoogleMapHelper.AddPinToPinLineAsync(New LatLng(vm_line.StartpunktBreitengrad, vm_line.StartpunktLaengengrad), True, vm_line.StartpunktIndex)

                    End If

                    If vm_line.EndpunktIndex > 0 Then

                        createdPinLine = Await CalvobexGoogleMapHelper.AddPinToPinLineAsync(New LatLng(vm_line.EndpunktBreitengrad, vm_line.EndpunktLaengengrad), IsNothing(createdPinLine), vm_line.EndpunktIndex)

                    End If

                    ' A line with neither point stored keeps PinLine as Nothing and is then
                    ' ignored by the selection handler.
                    vm_line.PinLine = createdPinLine

                Next vm_line


                ' Drawn lines that are not ticked are hidden, so only the ticked lines stand out
                ' after loading.
                Dim visibleLines As List(Of BemassungsLinieViewModel) = (From line In VM.Lines
                                                            Where (line.Auswahl = False And IsNothing(line.PinLine) = False)
                                                            Select line).ToList


                For Each line As BemassungsLinieViewModel In visibleLines

                    Await CalvobexGoogleMapHelper.HidePinLineAsync(line.PinLine)

                Next line

                radgrdLinien.Rebind()

            End If

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    Private Async Sub Evt_CalvobexGoogleMap_MapInitialized(sender As Object, e As MapInitializedRoutedEventArgs)

        Try

            ' GoogleMap Helper
            _CalvobexGoogleMapHelper = New CalvobexGoogleMapHelper(CalvobexGoogleMap)
            ' The helper must be initialized before any pin call; every other handler relies on it
            ' from here on.
            Await CalvobexGoogleMapHelper.InitializeAsync()

            ' Zoom setzen
            Await CalvobexGoogleMap.SetMapZoomAsync(20)

            ' MapType festsetzen
            Await CalvobexGoogleMap.SetMapTypeIdAsync(EMapTypeId.Satellite)

            ' 3D Ansicht deaktivieren
            Await CalvobexGoogleMap.SetMapTiltAsync(1)

            ' MapTypeControl deaktivieren
            Await CalvobexGoogleMap.SetMapTypeControlEnableAsync(False)

            ' 45Grad Ansicht vom Bild deaktivieren
            Await CalvobexGoogleMap.Set45DegreeImageryEnableAsync(False)

            ' FullScreenControl deaktivieren
            Await CalvobexGoogleMap.SetFullScreenControlEnableAsync(False)

            ' This request raises GeocodingCompleted, which centres the map and draws the stored
            ' lines.
            Await Me.CalvobexGoogleMap.Geocoder.BeginGeocodingAsync(New GeocoderAddressRequest(Me.VM.Adresse))

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    Private Async Sub Evt_CalvobexGoogleMap_MapMouseClick(sender As Object, e As MapMouseClickRoutedEventArgs)

        Try

            ' Clicks outside measuring mode are ignored.
            If VM.BemassungLaeuft = True Then

                Dim isNewMeasure As Boolean = IsNothing(CurrentPinLine)

                ' Before a new measurement, every ticked line is hidden and the selection cleared,
                ' so only the new line is highlighted.
                If isNewMeasure = True Then

                    'Alle anderen auf eine bestimmte Transparenz setzen
                    For Each line As BemassungsLinieViewModel In Me.VM.SelectedLines

                        Await CalvobexGoogleMapHelper.HidePinLineAsync(line.PinLine)

                    Next line

                    VM.ClearSelection()

                End If

                ' True starts a new PinLine with the first click; the second click adds the end
                ' pin to the same line. Index 0 marks a point set by clicking rather than loaded
                ' from the database.
                ' Nothing means the pin could not be added (the helper showed why); the line in
                ' progress stays, so the next click tries again.
                Dim addedPinLine As PinLine = Await CalvobexGoogleMapHelper.AddPinToPinLineAsync(e.Location, isNewMeasure, 0)
                If IsNothing(addedPinLine) Then Exit Sub
                CurrentPinLine = addedPinLine

                ' The second click completes the line: Pins(0) is the first click and Pins(1) the
                ' second.
                If isNewMeasure = False Then

                    'Aktuelle Linie entlang der Pins berechnen

                    Dim t1 As LatLng = New LatLng(Me.CurrentPinLine.Pins(0).Lat, Me.CurrentPinLine.Pins(0).Lng)
                    Dim t2 As LatLng = New LatLng(Me.CurrentPinLine.Pins(1).Lat, Me.CurrentPinLine.Pins(1).Lng)

                    Dim laenge As Double = Await Me.CalvobexGoogleMap.GeometryService.ComputeDistanceBetweenAsync(t1, t2)

                    ' The distance is rounded to one decimal, with halves going up: 12.25 becomes
                    ' 12.3, not 12.2.
                    laenge = Math.Round(laenge, 1, MidpointRounding.AwayFromZero)

                    ' The new line starts ticked, so it stays visible, and is linked to the
                    ' finished PinLine so later deletion or hiding can find it.
                    Dim linie As BemassungsLinieViewModel = New BemassungsLinieViewModel(New BemassungsLinie) With {.KundenNr = AppSettings.Instance.KundenNr,
                                                                                                              .BaustellenNr = AppSettings.Instance.BaustellenNr,
                                                                                                              .Laenge = laenge,
                                                                                                              .Auswahl = True,
                                                                                                              .PinLine = Me.CurrentPinLine}

                    VM.Lines.Add(linie)

                    ' Resets so the next click starts another line.
                    CurrentPinLine = Nothing

                End If

            End If

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

    Private Async Sub Evt_VM_LineSelectionChanged(sender As Object, e As SelectionChangedEventArgs(Of BemassungsLinieViewModel))

        Try

            Dim linie As BemassungsLinieViewModel = e.Item

            ' Lines that were never drawn have nothing to show or hide.
            If IsNothing(linie.PinLine) = True Then

                Exit Sub

            End If

            ' Ticking a line shows its drawing and unticking hides it, keeping the map in step
            ' with the grid's Auswahl column.
            If linie.Auswahl = True Then

                Await CalvobexGoogleMapHelper.ShowPinLineAsync(linie.PinLine)

            Else

                Await CalvobexGoogleMapHelper.HidePinLineAsync(linie.PinLine)

            End If

        Catch ex As Exception

            Dialogservice.Instance.ShowErr(ex)

        End Try

    End Sub

#End Region

End Class
End Namespace
