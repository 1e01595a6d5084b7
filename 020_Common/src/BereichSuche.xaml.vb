' A modal window for picking an address: the caller sets BereichMaster, and on Loaded the matching
' radio button is checked, whose Checked handler loads that category's addresses (or all five)
' into the grid. Loaded address lists are cached per category, so switching back to a category
' reuses its list without fetching it again. Typing in the search box feeds a lazily created
' filter descriptor on the grid. OK or a double-click writes the chosen address into AppSettings
' and clears Cancel. Any other way of closing leaves Cancel True, so the caller should read Cancel
' after the window closes.
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.Docking
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports WinArchivData


Partial Public Class BereichSuche
    Inherits Window
    ''' <summary>
    ''' Category of addresses to show, compared against the GlobalSettings.BereichMaster members;
    ''' set by the caller before showing and overwritten by the radio handler whenever the user
    ''' switches category.
    ''' </summary>
    Public Property BereichMaster As Integer
    ''' <summary>
    ''' Starts True and is set False only after SetAppSettingsParameter has stored a selection, so
    ''' closing by the title bar or after a load error reads as cancelled.
    ''' </summary>
    Public Property Cancel As Boolean = True
    Private _CustomFilterDescriptorAdressen As CustomFilterDescriptor
    ''' <summary>
    ''' Created on first access from the grid's data columns and added to FilterDescriptors exactly
    ''' once; later accesses return the same instance, so the grid never carries two of these
    ''' filters.
    ''' </summary>
    Public ReadOnly Property CustomFilterDescriptorAdressen As CustomFilterDescriptor
        Get
            If _CustomFilterDescriptorAdressen Is Nothing Then
                _CustomFilterDescriptorAdressen = New CustomFilterDescriptor(radgrdAdressen.Columns.OfType(Of GridViewDataColumn))
                radgrdAdressen.FilterDescriptors.Add(_CustomFilterDescriptorAdressen)
            End If
            Return _CustomFilterDescriptorAdressen
        End Get
    End Property

#Region "Events"
    ''' <summary>
    ''' InitControls triggers the first data load through the radio Checked event; focus then goes
    ''' to the search box so the user can type at once.
    ''' </summary>
    Private Sub Evt_BereichSuche_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Call Me.InitControls()
            txtSuchbegriff.Focus()

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Clearing the text raises TextChanged, which also resets the grid filter to the empty value.
    ''' </summary>
    Private Sub Evt_btnSuchbegriffVelveLorLöschen_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        With txtSuchbegriff
            .Clear()
            .Focus()
        End With
    End Sub
    ''' <summary>
    ''' Only shows the group panel; grouping itself is left to the user dragging columns there.
    ''' </summary>
    Private Sub Evt_chkGruppierung_Checked(sender As Object, e As RoutedEventArgs) Handles chkGruppierung.Checked
        Try
            radgrdAdressen.ShowGroupPanel = True

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Existing groupings are removed along with the panel; otherwise the grid would stay grouped
    ''' with no visible way to undo it.
    ''' </summary>
    Private Sub Evt_chkGruppierung_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkGruppierung.Unchecked
        Try
            With radgrdAdressen
                .ShowGroupPanel = False
                If .GroupCount > 0 Then .GroupDescriptors.Clear()
            End With

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' All six radio buttons share this handler, and sender decides the category. The search text
    ''' is emptied before reloading so the new list is not filtered by the previous term, because
    ''' TextChanged pushes the empty text into the filter.
    ''' </summary>
    Private Sub Evt_radBereich_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radKunde.Checked, radLieferant.Checked, radInteressent.Checked, radArchitekt.Checked, radSonstige.Checked, radAlle.Checked
        Try
            Select Case True
                Case sender Is radKunde : _BereichMaster = GlobalSettings.BereichMaster.Kunde
                Case sender Is radLieferant : _BereichMaster = GlobalSettings.BereichMaster.Lieferant
                Case sender Is radInteressent : _BereichMaster = GlobalSettings.BereichMaster.Interessent
                Case sender Is radArchitekt : _BereichMaster = GlobalSettings.BereichMaster.Architekt
                Case sender Is radSonstige : _BereichMaster = GlobalSettings.BereichMaster.Sonstige
                Case sender Is radAlle : _BereichMaster = GlobalSettings.BereichMaster.Alle
            End Select
            txtSuchbegriff.Text = String.Empty

            Call Me.LoadData()

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' For OK, a failed SetAppSettingsParameter exits before Close, keeping the window open so the
    ''' user can still pick a row; Abbrechen always closes with Cancel True.
    ''' </summary>
    Private Sub Evt_radbtnOKCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles radbtnOK.Click, _
                                                                                                        radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                If Not SetAppSettingsParameter() Then Exit Sub
                _Cancel = False
            ElseIf sender Is radbtnAbbrechen Then
                _Cancel = True
            End If
            Me.Close()

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Same outcome as OK, but if nothing can be selected the window simply stays open after the
    ''' information message.
    ''' </summary>
    Private Sub Evt_radgrdAdressen_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles radgrdAdressen.MouseDoubleClick
        Try
            If SetAppSettingsParameter() Then
                Cancel = False
                Me.Close()
            End If

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Each keystroke replaces the descriptor's FilterValue; the matching across columns is done
    ''' inside CustomFilterDescriptor.
    ''' </summary>
    Private Sub Evt_txtSuchbegriff_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Me.CustomFilterDescriptorAdressen.FilterValue = txtSuchbegriff.Text
        txtSuchbegriff.Focus()
    End Sub

#End Region
#Region "Init"
    Public Sub New()
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Maps a category to the one-letter code passed to the data layer, for example Lieferant gives
    ''' "L". Alle and any unknown value give an empty string; LoadData never passes Alle here
    ''' because it expands it first.
    ''' </summary>
    Private Function Convert(pintBereich As Integer) As String
        Select Case pintBereich
            Case GlobalSettings.BereichMaster.Kunde : Return "K"
            Case GlobalSettings.BereichMaster.Interessent : Return "I"
            Case GlobalSettings.BereichMaster.Lieferant : Return "L"
            Case GlobalSettings.BereichMaster.Architekt : Return "A"
            Case GlobalSettings.BereichMaster.Sonstige : Return "S"
            Case Else : Return String.Empty
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the twelve fixed columns; Columns.Clear makes repeated calls safe against
    ''' duplicates. Each binding path must match a KundeAdresse property name, or that column shows
    ''' empty cells.
    ''' </summary>
    Private Sub CreateColumns()
        Dim Col As New GridViewDataColumn

        Try
            With radgrdAdressen
                .Columns.Clear()
                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("AdressArt")
                    .Header = " "
                    .UniqueName = "AdressArt"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("KundenNr")
                    .Header = "Kunde-Nr"
                    .UniqueName = "KundenNr"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("AdressAnrede")
                    .Header = "Anrede"
                    .UniqueName = "AdressAnrede"
                End With
                .Columns.Add(Col)
                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Name1")
                    .Header = "Name-1"
                    .UniqueName = "Name1"
                End With
                .Columns.Add(Col)
                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Name2")
                    .Header = "Name-2"
                    .UniqueName = "Name2"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Straße")
                    .Header = "Straße"
                    .UniqueName = "Straße"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("PLZ1")
                    .Header = "PLZ"
                    .UniqueName = "PLZ1"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Ort")
                    .Header = "Ort"
                    .UniqueName = "Ort"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Telefon1")
                    .Header = "Telefon-1"
                    .UniqueName = "Telefon1"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Telefon2")
                    .Header = "Telefon-2"
                    .UniqueName = "Telefon2"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("Telefax")
                    .Header = "Fax"
                    .UniqueName = "Telefax"
                End With
                .Columns.Add(Col)

                Col = New GridViewDataColumn
                With Col
                    .DataMemberBinding = New System.Windows.Data.Binding("EMail")
                    .Header = "Mail"
                    .UniqueName = "EMail"
                End With
                .Columns.Add(Col)
            End With

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Setting IsChecked raises Evt_radBereich_Checked, which runs LoadData, so data is bound
    ''' before CreateColumns runs. If BereichMaster matches no case, no radio is checked and the
    ''' grid stays empty until the user picks a category.
    ''' </summary>
    Private Sub InitControls()
        Try
            Select Case _BereichMaster
                Case GlobalSettings.BereichMaster.Kunde : radKunde.IsChecked = True
                Case GlobalSettings.BereichMaster.Lieferant : radLieferant.IsChecked = True
                Case GlobalSettings.BereichMaster.Interessent : radInteressent.IsChecked = True
                Case GlobalSettings.BereichMaster.Architekt : radArchitekt.IsChecked = True
                Case GlobalSettings.BereichMaster.Sonstige : radSonstige.IsChecked = True
                Case GlobalSettings.BereichMaster.Alle : radAlle.IsChecked = True
            End Select

            Call CreateColumns()

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub LoadData()
        ' A Static local in an instance method lives as long as this window instance. It caches
        ' each category's list by its BereichMaster value, so later switches to a category already
        ' loaded skip the data call.
        Static Adressen As New Dictionary(Of Int32, List(Of KundeAdresse))

        Try
            Dim lstAdressArten As New List(Of Integer)

            ' Alle expands to the five concrete categories. For example, Alle yields five lookups,
            ' concatenated in the order Kunde, Lieferant, Interessent, Architekt, Sonstige.
            If _BereichMaster = GlobalSettings.BereichMaster.Alle Then
                lstAdressArten.Add(GlobalSettings.BereichMaster.Kunde)
                lstAdressArten.Add(GlobalSettings.BereichMaster.Lieferant)
                lstAdressArten.Add(GlobalSettings.BereichMaster.Interessent)
                lstAdressArten.Add(GlobalSettings.BereichMaster.Architekt)
                lstAdressArten.Add(GlobalSettings.BereichMaster.Sonstige)
            Else
                lstAdressArten.Add(_BereichMaster)
            End If

            Dim lstAlleAdressen As New List(Of WinArchivData.KundeAdresse)
            For Each AdressArt As Integer In lstAdressArten
                Dim lstGruppenAdressen As List(Of KundeAdresse) = Nothing

                ' Only uncached categories hit the data layer; a failed fetch is never stored, so
                ' a later attempt would try again.
                If Adressen.TryGetValue(AdressArt, lstGruppenAdressen) = False Then
                    Dim Err As String = ""

                    lstGruppenAdressen = WinArchivData.ProjektData.GetDataKundenLieferantInteressentAdressen(Convert(AdressArt), Err, "")

                    ' Either a non-empty error text or a Nothing result counts as failure. The
                    ' window closes with Cancel still True, and with Alle any categories fetched
                    ' before the failure stay cached.
                    If (Not String.IsNullOrEmpty(Err)) Or (IsNothing(lstGruppenAdressen)) Then
                        MessageBox.Show("Kundendaten konnten nicht geladen werden." & vbNewLine & "Fehler: " & Err, "Fehler beim Datenzugriff...", MessageBoxButton.OK, MessageBoxImage.Error)
                        Me.Close()
                        Exit Sub
                    End If

                    Adressen(AdressArt) = lstGruppenAdressen
                End If
                ' The elements are copied into the new combined list, so the cached per-category
                ' lists themselves are not changed.
                lstAlleAdressen.AddRange(lstGruppenAdressen)
            Next

            ' A fresh list is bound on every load, replacing the previous ItemsSource entirely
            ' rather than merging into it.
            radgrdAdressen.ItemsSource = lstAlleAdressen

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only after AppSettings has been written. If nothing is selected but the grid's
    ''' Items holds exactly one entry, that entry is taken automatically; for example, a search that
    ''' narrows the list to one address lets OK succeed without a click.
    ''' </summary>
    Private Function SetAppSettingsParameter() As Boolean
        Try
            With radgrdAdressen
                If IsNothing(.SelectedItem) Then
                    If .Items.Count = 1 Then
                        .SelectedItem = .Items(0)
                    Else
                        MessageBox.Show("Bitte wählen aus der Liste einen Eintrag aus.", "keine Auswahl getroffen...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                End If
                ' The cast throws if the item is not a KundeAdresse; the Catch then reports the
                ' error and returns False, so the window stays open.
                Dim Adresse = CType(.SelectedItem, KundeAdresse)
                AppSettings.Kunde = Adresse
                ' ProjektReparatur is reset to empty on every address selection made here.
                AppSettings.ProjektReparatur = String.Empty
                AppSettings.KundeLieferantInteressent = Adresse.AdressArt


                AppSettings.KundeLieferantInteressentNr = Adresse.KundenNr
            End With

            Return True

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function
#End Region

End Class
