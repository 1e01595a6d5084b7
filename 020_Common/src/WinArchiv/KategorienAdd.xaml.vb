' Builds a dialog that either files documents from disk into a chosen customer's archive folder or
' records an activity (Tätigkeit) for a chosen customer, depending on ModusKategorie. Once the
' window has rendered, InitControls sets up radio buttons, grid columns and combo boxes, and then
' LoadDataKunde fills the address grid for the current BereichFlag. Selecting an address and then
' Projekt or Reparatur loads that address's projects or repairs into the second grid. Changing the
' address resets that second grid. In document mode, files are copied into a folder path built
' from area, address number, project and category, and each source is deleted once its copy
' succeeds. In activity mode, OK checks the inputs, fills the Tätigkeit object and sets Cancel to
' False, and the caller reads both after the window closes.
Option Explicit On
Option Infer Off
Option Strict On
Imports WinArchiv
Imports WinArchivData
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports System.IO
Imports System.ServiceProcess
Imports System.Windows
Imports Common
Imports Common.VB
Imports Common.VB.Classes
Imports KD = Common.Key_Definitions
Imports System.Windows.Controls.Primitives
Imports System.Runtime.InteropServices

Namespace WinArchiv
Public Class KategorienAdd

#Region "Properties"
  ''' <summary>
  ''' Stays False until InitControls has finished, so that Checked events raised while controls are
  ''' being set up do not trigger any data loading.
  ''' </summary>
  Private _bolContentRendered As Boolean = False
  ''' <summary>
  ''' Height of whichever of the two view rows had a nonzero ActualHeight at start-up; SwitchModus
  ''' gives this height to the visible row and zero to the other.
  ''' </summary>
  Private _dblActHeightMultiSector As Double
  ''' <summary>
  ''' Starts as True so that closing the window in any way other than a successful OK reports a
  ''' cancel to the caller.
  ''' </summary>
  Private _Cancel As Boolean = True
  Public Property Cancel() As Boolean
    Get
      Return _Cancel
    End Get
    Set(ByVal value As Boolean)
      _Cancel = value
    End Set
  End Property

  ''' <summary>
  ''' One-letter area code passed to the data layer to choose which address or project set is
  ''' loaded; it is normally set through BereichMaster.
  ''' </summary>
  Private _BereichFlag As String
  Public Property BereichFlag() As String
    Get
      Return _BereichFlag
    End Get
    Set(ByVal value As String)
      _BereichFlag = value
    End Set
  End Property
  Private _BereichMaster As Integer
  Public Property BereichMaster() As Integer
    Get
      Return _BereichMaster
    End Get
    Set(ByVal value As Integer)
      ' Storing the value also derives BereichFlag, for example Kunde gives "K" and Lieferant
      ' gives "L"; a value outside the five listed cases leaves BereichFlag as it was.
      _BereichMaster = value
      Select Case _BereichMaster
        Case GlobalSettings.BereichMaster.Architekt
          BereichFlag = "A"
        Case GlobalSettings.BereichMaster.Interessent
          BereichFlag = "I"
        Case GlobalSettings.BereichMaster.Kunde
          BereichFlag = "K"
        Case GlobalSettings.BereichMaster.Lieferant
          BereichFlag = "L"
        Case GlobalSettings.BereichMaster.Sonstige
          BereichFlag = "S"
      End Select
    End Set
  End Property

  ''' <summary>
  ''' True shows the document-filing section, False shows the activity-entry section (see
  ''' SwitchModus and InitControls).
  ''' </summary>
  Private _ModusKategorie As Boolean
  Public Property ModusKategorie() As Boolean
    Get
      Return _ModusKategorie
    End Get
    Set(ByVal value As Boolean)
      _ModusKategorie = value
    End Set
  End Property

  ''' <summary>
  ''' In activity mode this is the result object filled by the OK button; InitControls creates a
  ''' fresh one when ModusKategorie is False.
  ''' </summary>
  Private _Tätigkeit As WinArchivData.Tätigkeit
  Public Property Tätigkeit() As WinArchivData.Tätigkeit
    Get
      Return _Tätigkeit
    End Get
    Set(ByVal value As WinArchivData.Tätigkeit)
      _Tätigkeit = value
    End Set
  End Property
#End Region

#Region "Filter Properties"
  Private _CustomFilterDescriptorAdressen As CustomFilterDescriptor
  Public ReadOnly Property CustomFilterDescriptorAdressen() As CustomFilterDescriptor
    Get
      ' Created on first access and then cached, so the descriptor gets the grid's data columns as
      ' they exist at that moment and is added to the grid's FilterDescriptors only once.
      If _CustomFilterDescriptorAdressen Is Nothing Then
        _CustomFilterDescriptorAdressen = New CustomFilterDescriptor(Me.radgrdKunden.Columns.OfType(Of GridViewDataColumn))
        Me.radgrdKunden.FilterDescriptors.Add(_CustomFilterDescriptorAdressen)
      End If

      Return _CustomFilterDescriptorAdressen
    End Get
  End Property

  Private _CustomFilterDescriptorProjekt As CustomFilterDescriptor
  Public ReadOnly Property CustomFilterDescriptorProjekt() As CustomFilterDescriptor
    Get
      ' Same lazy single creation as the address descriptor, but for the project/repair grid.
      If _CustomFilterDescriptorProjekt Is Nothing Then
        _CustomFilterDescriptorProjekt = New CustomFilterDescriptor(Me.radgrdPrjRep.Columns.OfType(Of GridViewDataColumn))
        Me.radgrdPrjRep.FilterDescriptors.Add(_CustomFilterDescriptorProjekt)
      End If

      Return _CustomFilterDescriptorProjekt
    End Get
  End Property

  Private Sub Event_btnSuchbegriffKundeLöschen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    With txtSuchbegriffKunde
      ' Resets the project grid and selects "keine Auswahl" before the text is cleared; clearing
      ' then raises TextChanged, which removes the address filter.
      Me.InitItemsSourceProjekt()
      .Clear()
      .Focus()
    End With
  End Sub

  Private Sub Event_btnSuchbegriffProjektLöschen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    With txtSuchbegriffProjekt
      .Clear()
      .Focus()
    End With
  End Sub

  Private Sub Event_txtSuchbegriffKunde_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
    ' Each keystroke pushes the whole current text into the cached filter descriptor, so the grid
    ' is re-filtered on every change; focus is given back to the box afterwards.
    Me.CustomFilterDescriptorAdressen.FilterValue = Me.txtSuchbegriffKunde.Text
    Me.txtSuchbegriffKunde.Focus()
  End Sub

  Private Sub Event_txtSuchbegriffProjekt_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
    ' Same live filtering as the address search, applied to the project/repair grid.
    Me.CustomFilterDescriptorProjekt.FilterValue = Me.txtSuchbegriffProjekt.Text
    Me.txtSuchbegriffProjekt.Focus()
  End Sub
#End Region

#Region "Form procedures"
  Private Sub SetKundeLieferantInteressent()
    Try
      Select Case True
        Case Me.radKunde.IsChecked
        Case Me.radLieferant.IsChecked
        Case Me.radArchitekt.IsChecked
        Case Me.radSonstige.IsChecked
      End Select

    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_KategorienAdd_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
    Try
      ' InitControls runs before the rendered flag is set, so the IsChecked assignments inside it
      ' do not load data through their Checked handlers; the single explicit LoadDataKunde call
      ' afterwards loads the addresses once.
      Me.InitControls()
      Me._bolContentRendered = True

      Me.LoadDataKunde()
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub InitControls()
    Dim arrKategorien As List(Of ArchivKategorie)
    Dim intIndex As Integer
    Dim strBereich As String
    Dim rccb As RadComboBox
    Dim arrMitarbeiter As List(Of String)
    Dim rCboMitarbeiter As RadComboBox

#If DEBUG Then
#Else
    Try
#End If
      ' Checks the radio button that matches the area given by the caller; if that raises
      ' radQuelle's Checked handler, the handler only sets BereichMaster again and its load call
      ' returns early because rendering is not yet flagged.
      intIndex = Me._BereichMaster
      If intIndex = GlobalSettings.BereichMaster.Kunde Then
        Me.radKunde.IsChecked = True
      ElseIf intIndex = GlobalSettings.BereichMaster.Lieferant Then
        Me.radLieferant.IsChecked = True
      ElseIf intIndex = GlobalSettings.BereichMaster.Interessent Then
        Me.radInteressent.IsChecked = True
      ElseIf intIndex = GlobalSettings.BereichMaster.Architekt Then
        Me.radArchitekt.IsChecked = True
      ElseIf intIndex = GlobalSettings.BereichMaster.Sonstige Then
        Me.radSonstige.IsChecked = True
      End If

      ' Starts with no project/repair list; the matching Checked handler returns early here for
      ' the same reason.
      Me.radKeineAuswahl.IsChecked = True

      ' Grid columns are built in code, and this has to happen before anything first touches the
      ' filter descriptor properties, which capture the columns.
      Me.CreateColumnsKunde()
      Me.CreateColumnsProjekt()

      'Kategorien laden
      strBereich = ""
      ' An empty area string with EnumKategorieArt.Alle asks for all archive categories; the first
      ' one is preselected and later becomes the target folder name when files are filed.
      arrKategorien = ProjektData.GetArchivKategorien(ArchivKategorie.EnumKategorieArt.Alle, strBereich)

      rccb = Me.radcboKategorien
      rccb.ItemsSource = arrKategorien
      If rccb.Items.Count > 0 Then
        rccb.SelectedIndex = 0
      End If
      rccb = Nothing

      ' The document row is measured first; only if it has no height is the activity row used. If
      ' both are zero, the field keeps its default of 0.
      If Me.grdDokumente.ActualHeight > 0 Then
        Me._dblActHeightMultiSector = Me.grdDokumente.ActualHeight
      ElseIf Me.grdTätigkeiten.ActualHeight > 0 Then
        Me._dblActHeightMultiSector = Me.grdTätigkeiten.ActualHeight
      End If
      Me.SwitchModus(Me._dblActHeightMultiSector)

      ' Stays disabled until a file selection has filled the document list.
      Me.radbtnFileZuordnen.IsEnabled = False


      ' The activity-mode controls are only set up when the dialog is not in document mode.
      If Me._ModusKategorie = False Then
        Me.Tätigkeit = New WinArchivData.Tätigkeit

        With Me.radcboKategorie
          .Items.Clear()
          ' Each entry's Tag holds the prefix that OK places in front of the title; "ohne
          ' Kategorie" has an empty Tag, so its title is just the trimmed description text.
          .Items.Add(New RadComboBoxItem With {.Content = "ohne Kategorie", .Tag = String.Empty})
          .Items.Add(New RadComboBoxItem With {.Content = "Telefonat", .Tag = WinArchivData.Tätigkeit.GetKategorieTitelPrefix(ArchivKategorie.EnumInterneKategorie.Telefonnotiz).FirstOrDefault})
          .Items.Add(New RadComboBoxItem With {.Content = "Besuch", .Tag = WinArchivData.Tätigkeit.GetKategorieTitelPrefix(ArchivKategorie.EnumInterneKategorie.Besuch).FirstOrDefault})
          .SelectedIndex = 0
        End With

        'Mitarbeiter des Archivs laden
        arrMitarbeiter = ProjektData.GetDataBenutzer
        rCboMitarbeiter = Me.radcboMitarbeiter
        With rCboMitarbeiter
          .Items.Clear()
          For Each strMitarbeiter As String In arrMitarbeiter
            .Items.Add(strMitarbeiter)
          Next
          If .Items.Count = 0 Then
            Me.radcboMitarbeiter.Items.Add("Allgemein")
          End If
          .SelectedIndex = 0
        End With
        rCboMitarbeiter = Nothing

        ' The activity date defaults to today, so the date check in CheckTätigkeit passes unless
        ' the user clears it.
        Me.raddtpDatum.SelectedDate = Date.Today
      End If

#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

#End Region

  ''' <summary>
  ''' Replaces all columns of the address grid with seven bound columns; the binding paths must
  ''' match property names of KundeAdresse, and the UniqueName values equal those paths.
  ''' </summary>
  Private Sub CreateColumnsKunde()
    Dim objNewColumn As GridViewDataColumn = New GridViewDataColumn
#If DEBUG Then
#Else
    ' As in every handler here, exceptions are caught and shown only in non-DEBUG builds; in DEBUG
    ' builds they propagate to the caller.
    Try
#End If

      With Me.radgrdKunden
        .Columns.Clear()

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("KundenNr")
          .Header = " Kunden-Nr "
          .UniqueName = "KundenNr"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("AdressAnrede")
          .Header = " Anrede "
          .UniqueName = "AdressAnrede"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("Name1")
          .Header = " Name- 1"
          .UniqueName = "Name1"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("Name2")
          .Header = " Name-2 "
          .UniqueName = "Name2"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("Straße")
          .Header = " Straße "
          .UniqueName = "Straße"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("PLZ1")
          .Header = " PLZ "
          .UniqueName = "PLZ1"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("Ort")
          .Header = " Ort "
          .UniqueName = "Ort"
        End With
        .Columns.Add(objNewColumn)

      End With

#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If

  End Sub

  ''' <summary>
  ''' Builds the project/repair grid columns; the same column layout is used for both flags because
  ''' both loaders return KundeProjekte items.
  ''' </summary>
  Private Sub CreateColumnsProjekt()
    Dim objNewColumn As GridViewDataColumn = New GridViewDataColumn
#If DEBUG Then
#Else
    Try
#End If

      With Me.radgrdPrjRep
        .Columns.Clear()

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("PrjNr")
          .Header = " Prj-Nr "
          .UniqueName = "PrjNr"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("PrjSuchbegriff")
          .Header = " Suchbegriff "
          .UniqueName = "PrjSuchbegriff"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("HNr")
          .Header = " Nr "
          .UniqueName = "HNr"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("HName1")
          .Header = " Name "
          .UniqueName = "HName1"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("HStraße")
          .Header = " Straße "
          .UniqueName = "HStraße"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("HPLZ")
          .Header = " PLZ "
          .UniqueName = "HPLZ"
        End With
        .Columns.Add(objNewColumn)

        objNewColumn = New GridViewDataColumn
        With objNewColumn
          .DataMemberBinding = New System.Windows.Data.Binding("HOrt")
          .Header = " Ort "
          .UniqueName = "HOrt"
        End With
        .Columns.Add(objNewColumn)
      End With

#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

#Region "Form data procedures"
  ''' <summary>
  ''' Loads the address list for the current BereichFlag; the data layer reports errors through
  ''' strMessages rather than by throwing, and any message closes the dialog.
  ''' </summary>
  Private Sub LoadDataKunde()
    Dim strMessages As String

    ' Skips loading during set-up; the ContentRendered handler makes the first call itself.
    If Me._bolContentRendered = False Then Return
    Me.Cursor = System.Windows.Input.Cursors.Wait
#If DEBUG Then
#Else
    Try
#End If
      strMessages = ""
      ' strMessages is cleared first so that only a message written by this call counts as a
      ' failure.
      Dim arrData As List(Of KundeAdresse) = ProjektData.GetDataKundenLieferantInteressentAdressen(Me._BereichFlag, strMessages, "")
      If String.IsNullOrEmpty(strMessages) Then
        Me.radgrdKunden.ItemsSource = arrData
      Else
        MessageBox.Show("Kundendaten konnten nicht geladen werden." & vbNewLine & "Fehler: " & strMessages, "Fehler beim Datenzugfriff...", MessageBoxButton.OK, MessageBoxImage.Error)
        Me.Close()
      End If

#If DEBUG Then
      ' In DEBUG builds there is no Finally, so the wait cursor is only reset when no exception
      ' occurs.
      Me.Cursor = Nothing
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      Me.Cursor = Nothing
    End Try
#End If
  End Sub

  ''' <summary>
  ''' pstrFlag selects the source: "P" loads projects and "R" loads repairs for the selected address
  ''' within the current area; any other value raises an ArgumentException.
  ''' </summary>
  Private Sub LoadDataPrjRep(pstrFlag As String)
    Dim strMessages As String

    If Me._bolContentRendered = False Then Return
    Me.Cursor = System.Windows.Input.Cursors.Wait
#If DEBUG Then
#Else
    Try
#End If
      ' Without a selected address nothing is loaded and the user is asked to choose one; the grid
      ' keeps its current contents.
      If Not IsNothing(Me.radgrdKunden.SelectedItem) Then
        Dim strKundennummer As String = CType(Me.radgrdKunden.SelectedItem, KundeAdresse).KundenNr
        Dim arrData As List(Of KundeProjekte)

        If pstrFlag = "P" Then
          strMessages = ""
          arrData = ProjektData.GetDataProjekteKundeLieferantInteressent(strKundennummer, Me.BereichFlag, strMessages)
        ElseIf pstrFlag = "R" Then
          strMessages = ""
          arrData = ProjektData.GetDataReparaturKunde(strKundennummer, Me.BereichFlag, strMessages)
        Else
          Throw New ArgumentException("LoadDataPrjRep: Ungültiges Funktions-Argument: pstrFlag=" & pstrFlag)
        End If
        ' On a data error the message is shown but the grid keeps its previous items, unlike
        ' LoadDataKunde, which closes the window.
        If String.IsNullOrEmpty(strMessages) Then
          Me.radgrdPrjRep.ItemsSource = arrData
          If arrData.Count = 0 Then

          End If
        Else
          MessageBox.Show("Projektdaten konnten nicht geladen werden." & vbNewLine & "Fehler: " & strMessages, "Fehler beim Datenzugfriff...", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
      Else
        MessageBox.Show("Bitte wählen Sie den Kunden/Interessenten/Lieferanten aus.", "keine Auswahl getroffen...", MessageBoxButton.OK, MessageBoxImage.Information)
      End If

#If DEBUG Then
      Me.Cursor = Nothing
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      Me.Cursor = Nothing
    End Try
#End If
  End Sub

#End Region

#Region "Controlevents"
  ''' <summary>
  ''' Shared Checked handler for the area radio buttons: it identifies the sender, sets
  ''' BereichMaster (which also updates BereichFlag) and reloads the address grid.
  ''' </summary>
  Private Sub Event_radQuelle_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
#If DEBUG Then
#Else
    Try
#End If
      Select Case True
        Case sender Is radKunde
          Me.BereichMaster = GlobalSettings.BereichMaster.Kunde
        Case sender Is radLieferant
          Me.BereichMaster = GlobalSettings.BereichMaster.Lieferant
        Case sender Is radInteressent
          Me.BereichMaster = GlobalSettings.BereichMaster.Interessent
        Case sender Is radArchitekt
          Me.BereichMaster = GlobalSettings.BereichMaster.Architekt
        Case sender Is radSonstige
          Me.BereichMaster = GlobalSettings.BereichMaster.Sonstige
      End Select
      ' LoadDataKunde replaces the grid's ItemsSource, so the address selection is lost and the
      ' project grid is reset through the SelectionChanged handler.
      Me.LoadDataKunde()
#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

  Private Sub Event_radProjektReparatur_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles radKeineAuswahl.Checked, radProjekt.Checked, radReparatur.Checked
#If DEBUG Then
#Else
    Try
#End If
      ' Ignored until rendering is complete, which keeps InitControls from loading project data.
      If Me._bolContentRendered = False Then Return
      Select Case True
        Case sender Is Me.radProjekt
          Me.LoadDataPrjRep("P")
        Case sender Is Me.radReparatur
          Me.LoadDataPrjRep("R")
        Case sender Is Me.radKeineAuswahl
          ' "keine Auswahl" shows an empty list rather than Nothing and also clears the project
          ' search text, which in turn clears that grid's filter.
          Me.radgrdPrjRep.ItemsSource = New List(Of KundeProjekte)
          Me.txtSuchbegriffProjekt.Text = String.Empty
      End Select
#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

  Private Sub Event_radgrdKunden_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdKunden.SelectionChanged
#If DEBUG Then
#Else
    Try
#End If
      ' Any change of the selected address drops the project/repair list, so the list shown never
      ' belongs to a different address.
      Me.InitItemsSourceProjekt()
#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

  Private Sub InitItemsSourceProjekt()
#If DEBUG Then
#Else
    Try
#End If
      ' Replaces an existing source with an empty list; a grid that was never bound keeps Nothing.
      If Not IsNothing(Me.radgrdPrjRep.ItemsSource) Then
        Me.radgrdPrjRep.ItemsSource = New List(Of KundeProjekte)
      End If
      ' If the button is not already checked, this raises the Checked handler above, which also
      ' clears the project search box.
      Me.radKeineAuswahl.IsChecked = True
#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

  Private Sub Event_radbtnFileSelect_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles radbtnFileSelect.Click
    Dim odlgDocuments As Microsoft.Win32.OpenFileDialog
    Dim intIndex As Integer

#If DEBUG Then
#Else
    Try
#End If
      ' Every file selection replaces the previous list instead of adding to it, even if the
      ' dialog is then cancelled.
      Me.radlstDokumente.Items.Clear()

      odlgDocuments = New Microsoft.Win32.OpenFileDialog
      odlgDocuments.Multiselect = True
      odlgDocuments.Title = "Auswahl Dokumente..."
      odlgDocuments.Filter = "Alle Dateien (*.*)|*.*"
      ' ShowDialog returns a nullable Boolean, so Nullable.Equals treats both False and Nothing as
      ' not confirmed.
      If Nullable.Equals(odlgDocuments.ShowDialog(), True) Then
        intIndex = 0
        ' SafeFileNames and FileNames are parallel arrays; intIndex is increased before use, so
        ' intIndex - 1 points to the full path for the same entry. For example, the second file
        ' reads FileNames(1).
        For Each strFilename As String In odlgDocuments.SafeFileNames
          intIndex += 1
          ' The list shows only the file name, while Tag keeps the full path, which is used later
          ' as the copy source.
          Me.radlstDokumente.Items.Add(New RadListBoxItem With {.Content = strFilename, .Tag = odlgDocuments.FileNames(intIndex - 1)})
        Next
      End If

      ' All newly added files start selected, so filing acts on the whole selection unless the
      ' user deselects some.
      If Me.radlstDokumente.Items.Count > 0 Then
        For Each itm As RadListBoxItem In Me.radlstDokumente.Items
          itm.IsSelected = True
        Next
      End If

      Me.radbtnFileZuordnen.IsEnabled = Me.radlstDokumente.Items.Count > 0

#If DEBUG Then
#Else
    Catch ex As Exception
      Call Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If

  End Sub

  ''' <summary>
  ''' Files the selected documents for the selected address: it asks for confirmation, builds the
  ''' target folder, copies each file, deletes the source after a successful copy and removes the
  ''' entries from the list.
  ''' </summary>
  Private Sub Event_radbtnFileZuordnen_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim objKategorie As ArchivKategorie
    Dim strMessage As String
    Dim strProjektNummer As String = String.Empty
    Dim strKundennummer As String
    Dim strPath As String
    Dim rlbi As Telerik.Windows.Controls.RadListBoxItem
    Dim strSourceFile As String
    Dim strTargetFile As String
    Dim objItem As Object
    Dim arrItems As Object()

    'Documents soll Verteiler sein und nach Kategorien aufteilen, aber auch zu Projekten
    'Alle selektierten Items in andere Kategoire übertragen
#If DEBUG Then
#Else
    Try
#End If

      If Me.radlstDokumente.SelectedItems.Count > 0 Then
        If IsNothing(Me.radgrdKunden.SelectedItem) Then
          MessageBox.Show("Bitte wählen Sie den Kunden/Interessenten/Lieferanten aus.", "keine Auswahl getroffen...", MessageBoxButton.OK, MessageBoxImage.Information)
          Return
        End If
        ' The selected archive category is required here; its Bezeichnung becomes both part of the
        ' confirmation text and the last folder segment.
        objKategorie = CType(Me.radcboKategorien.SelectedItem, ArchivKategorie)

        strMessage = String.Empty
        If Me.radlstDokumente.SelectedItems.Count = 1 Then
          strMessage = "Wollen Sie das ausgewählte Dokument: " & vbNewLine & CType(Me.radlstDokumente.SelectedItems(0), RadListBoxItem).Content.ToString & " jetzt der Kategorie: " & vbNewLine & objKategorie.Bezeichnung & vbNewLine & " jetzt zuordnen?"
        Else
          strMessage = "Wollen Sie die " & Me.radlstDokumente.SelectedItems.Count.ToString & " ausgewählten Dokumente jetzt der Kategorie: " & vbNewLine & objKategorie.Bezeichnung & " zuordnen?"
        End If
        ' Any answer other than Yes leaves both the files and the list unchanged.
        If MessageBox.Show(strMessage, "Dokumente übertragen...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Return

        ' A project number is only used when a row is selected in the project/repair grid.
        If Not IsNothing(Me.radgrdPrjRep.SelectedItem) Then
          strProjektNummer = CType(Me.radgrdPrjRep.SelectedItem, KundeProjekte).PrjNr
        End If
        strKundennummer = CType(Me.radgrdKunden.SelectedItem, KundeAdresse).KundenNr

        ' Builds DocumentsPath\<area>\<number>[\Projekt or \Reparatur\<project
        ' number>]\<category>; for example, customer 10023 with project P7 and category Rechnungen
        ' gives DocumentsPath\Kunden\10023\Projekt\P7\Rechnungen.
        strPath = AppSettings.DocumentsPath
        Select Case Me._BereichMaster
          Case GlobalSettings.BereichMaster.Architekt
            strPath = strPath & "\Architekten\" & strKundennummer
          Case GlobalSettings.BereichMaster.Interessent
            strPath = strPath & "\Interessenten\" & strKundennummer
          Case GlobalSettings.BereichMaster.Kunde
            strPath = strPath & "\Kunden\" & strKundennummer
          Case GlobalSettings.BereichMaster.Lieferant
            strPath = strPath & "\Lieferanten\" & strKundennummer
          Case GlobalSettings.BereichMaster.Sonstige
            strPath = strPath & "\Sonstige\" & strKundennummer
        End Select

        ' If a project row is selected but neither Projekt nor Reparatur is checked, no project
        ' segment is added and the files go straight under the address folder.
        If strProjektNummer <> String.Empty Then
          If Me.radProjekt.IsChecked = True Then
            strPath = strPath & "\Projekt\" & strProjektNummer
          ElseIf Me.radReparatur.IsChecked = True Then
            strPath = strPath & "\Reparatur\" & strProjektNummer
          End If
        End If
        strPath = strPath & "\" & objKategorie.Bezeichnung

        ' CreateDirectory also creates any missing intermediate folders along the path.
        If Directory.Exists(strPath) = False Then
          Directory.CreateDirectory(strPath)
        End If

        Me.Cursor = System.Windows.Input.Cursors.Wait
        For Each rlbi In Me.radlstDokumente.SelectedItems
          strSourceFile = rlbi.Tag.ToString
          strTargetFile = strPath & "\" & rlbi.Content.ToString
          Dim bolCopied As Boolean = False
          ' A file whose name already exists in the target folder is not copied and its source
          ' stays where it is; a copy that throws is silently skipped, which also keeps the
          ' source.
          If File.Exists(strTargetFile) = False Then
            Try
              File.Copy(strSourceFile, strTargetFile, True)
              bolCopied = True
              Me.radlstProtokoll.Items.Add(New RadListBoxItem With {.Content = "übertrage Dokument: " & strTargetFile})
            Catch ex As Exception
            End Try
          End If
          If bolCopied Then
            ' The read-only attribute is cleared first because File.Delete fails on read-only
            ' files; together with the copy this moves the file.
            FileHelper.SetFileAttributeReadOnly(strSourceFile, False)
            File.Delete(strSourceFile)
          End If
        Next
        Me.Cursor = Nothing

      End If

      ' Selected items are copied into an array first, because removing items from the list while
      ' iterating SelectedItems would change the collection being enumerated.
      Dim colSelectedRadListBoxItems As New ArrayList
      For Each objItem In Me.radlstDokumente.SelectedItems
        colSelectedRadListBoxItems.Add(objItem)
      Next
      arrItems = colSelectedRadListBoxItems.ToArray()

      ' Every selected entry is removed from the list, including entries skipped above because the
      ' target existed or the copy failed; when nothing was selected, this removes nothing.
      For Each objItem In arrItems
        Me.radlstDokumente.Items.Remove(objItem)
      Next

      ' The file button stays enabled only while entries remain in the list.
      If Me.radlstDokumente.Items.Count > 0 Then
        Me.radbtnFileZuordnen.IsEnabled = True
      Else
        Me.radbtnFileZuordnen.IsEnabled = False
      End If

      'Der letzte Eintrag in radlstProtokoll muß immer angezeigt sein
      With Me.radlstProtokoll
        If .Items.Count > 0 Then
          ' Selecting the last log entry and calling BringIntoView keeps the newest transfer
          ' message visible.
          .SelectedIndex = .Items.Count - 1
          .BringIntoView()
        End If
      End With

#If DEBUG Then
#Else
    Catch Ex As Exception
      Call Dialogs.CdMsgBox.ShowErr(Ex, "", MessageBoxButton.OK)
    End Try
#End If

  End Sub

  Private Sub Event_hypMarkierung_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hypMarkierung.Click
    ' The Static value survives between clicks: the first click selects all entries, the next
    ' deselects all, and so on. It only flips when the list has entries.
    Static blnMarkierung As Boolean = True
#If DEBUG Then
#Else
    Try
#End If
      If Me.radlstDokumente.Items.Count > 0 Then
        For Each itm As RadListBoxItem In Me.radlstDokumente.Items
          itm.IsSelected = blnMarkierung
        Next
        blnMarkierung = Not blnMarkierung
      End If

#If DEBUG Then
#Else
    Catch ex As Exception
      Call Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If

  End Sub

  'Wechsel der Ansichten Dokumente / Tätigkeiten
  Private Sub SwitchModus(pdblHeight As Double)
#If DEBUG Then
#Else
    Try
#End If
      ' Shows exactly one of the two sections by giving it the stored height and collapsing the
      ' other to zero, based only on ModusKategorie.
      If Me._ModusKategorie = True Then
        Me.grdDokumente.Height = New GridLength(Me._dblActHeightMultiSector)
        Me.grdTätigkeiten.Height = New GridLength(0)
      Else
        Me.grdDokumente.Height = New GridLength(0)
        Me.grdTätigkeiten.Height = New GridLength(Me._dblActHeightMultiSector)
      End If
#If DEBUG Then
#Else
    Catch ex As Exception
      Call Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub
#End Region

#Region "Button procedures"
  ''' <summary>
  ''' Shared handler for OK and Cancel; only OK with valid input sets Cancel to False, and every
  ''' path that gets past validation closes the window.
  ''' </summary>
  Private Sub Event_radbtnOKCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
#If DEBUG Then
#Else
    Try
#End If
      If CBool(sender Is Me.radbtnOK) Then
        ' The address check runs before CheckTätigkeit, so a missing address is reported before
        ' any field errors.
        If IsNothing(Me.radgrdKunden.SelectedItem) Then
          MessageBox.Show("Bitte wählen Sie einen Kunden, Lieferanten, Interessenten oder Architekten aus.", "unvollständige Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
          Return
        End If

        If Me.CheckTätigkeit = False Then Return

        Dim objKunde As KundeAdresse = CType(Me.radgrdKunden.SelectedItem, KundeAdresse)
        Dim rcbiKategorie As RadComboBoxItem = CType(Me.radcboKategorie.SelectedItem, RadComboBoxItem)

        'Tätigkeit erzeugen
        Me.Tätigkeit.KundenAdr = objKunde.GetAnschrift(False)
        Me.Tätigkeit.KundenArt = Me.BereichFlag
        Me.Tätigkeit.KundenNr = objKunde.KundenNr
        If Not IsNothing(Me.radgrdPrjRep.SelectedItem) Then
          ' The selected row's PrjNr is stored whether the list holds projects or repairs; the
          ' Projekt flag below tells them apart.
          Me.Tätigkeit.PrjRepNr = CType(Me.radgrdPrjRep.SelectedItem, KundeProjekte).PrjNr
        Else
          Me.Tätigkeit.PrjRepNr = String.Empty
        End If
        Me.Tätigkeit.wr = Me.txtBeschreibung.Text.Trim
        ' The category prefix and the description are joined with a space and the result is
        ' trimmed, so an empty prefix leaves no leading space.
        Me.Tätigkeit.Titel = (rcbiKategorie.Tag.ToString & " " & Me.txtBezeichnung.Text.Trim).Trim
        ' .Value is only reached after CheckTätigkeit has confirmed that a date is selected.
        Me.Tätigkeit.Datum = Me.raddtpDatum.SelectedDate.Value
        Me.Tätigkeit.Mitarbeiter = Me.radcboMitarbeiter.SelectedItem.ToString
        ' RecordNr 0 marks the activity as a new record.
        Me.Tätigkeit.RecordNr = 0
        ' IsChecked is nullable, so = True counts only a definite check; Reparatur and "keine
        ' Auswahl" both give Projekt = False.
        If Me.radProjekt.IsChecked = True Then
          Me.Tätigkeit.Projekt = True
        Else
          Me.Tätigkeit.Projekt = False
        End If
        Me._Cancel = False
      Else
        Me._Cancel = True
      End If
      Me.Close()

#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
#End If
  End Sub

  ''' <summary>
  ''' Checks the fields in a fixed order (title text, date, follow-up date, description); the first
  ''' failure shows a message, focuses that field and returns False.
  ''' </summary>
  Private Function CheckTätigkeit() As Boolean
#If DEBUG Then
#Else
    Try
#End If
      If Me.txtBezeichnung.Text.Trim = String.Empty Then
        MessageBox.Show("Bitte geben Sie einen Bezeichnungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
        Me.txtBezeichnung.Focus()
        Return False
      End If

      If IsNothing(Me.raddtpDatum.SelectedDate) Then
        MessageBox.Show("Bitte geben Sie das Erfassungsdatum ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
        Me.raddtpDatum.Focus()
        Return False
      End If

      Select Case True
        ' This case matches when the follow-up box is checked or undetermined (Nothing), but the
        ' inner HasValue test means only a checked box with no date fails; an undetermined box
        ' passes.
        Case IsNothing(Me.chkWiedervorlage.IsChecked), Me.chkWiedervorlage.IsChecked
          If IsNothing(Me.raddtpWiedervorlage.SelectedDate) AndAlso Me.chkWiedervorlage.IsChecked.HasValue Then
            MessageBox.Show("Bei aktivierter Wiedervorlage müssen Sie ein Wiedevorlagedatum definieren.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
            Me.raddtpWiedervorlage.Focus()
            Return False
          End If
        Case Else
      End Select

      If Me.txtBeschreibung.Text.Trim = String.Empty Then
        MessageBox.Show("Bitte geben Sie den Beschreibungstext ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
        Me.txtBeschreibung.Focus()
        Return False
      End If

      Return True

#If DEBUG Then
#Else
    Catch ex As Exception
      Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      ' In non-DEBUG builds an exception during checking counts as invalid input, so OK does not
      ' close the window.
      Return False
    End Try
#End If
  End Function

#End Region

#Region "Checkboxes procedures"
  Private Sub Event_chkAlleProjekte_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkAlleProjekte.Click

  End Sub
#End Region
End Class
End Namespace
