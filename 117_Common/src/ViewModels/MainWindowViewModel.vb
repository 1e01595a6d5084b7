' A view model for the main window that holds its bindable state: the current address and its
' display label, the project collection with a selected and a visible project, document preview
' settings, several display flags, lookup lists for settings choices and an info banner. Setters
' report changes through the inherited OnPropertyChanged. Computed properties such as
' AdressBezeichnung, SelectedPrjRepNr and VisiblePrjRepNr are reported together with the values
' they depend on, so bindings on them refresh. The enum lookup dictionaries and the preview view
' model are built on first read and kept afterwards.
Imports Calvario.WinMail
Imports Common.VB.Data.Entities
Imports Common.VB.ExtensionMethods
Imports Dokumentenmanagement.Utils.CodexSSt

Namespace ViewModels
Public Class MainWindowViewModel
  Inherits Common.VB.Classes.PropertyChangedBase

  ''' <summary>
  ''' These names are passed to OnPropertyChanged, so each must match its property name exactly or
  ''' bindings to that property stop refreshing.
  ''' </summary>
  Public Const AdressBezeichnungPropertyName As String = "AdressBezeichnung"
  Public Const AdresseIstMitarbeiterPropertyName As String = "AdresseIstMitarbeiter"
  Public Const AdressePropertyName As String = "Adresse"
  Public Const DateiformatFilterPropertyName As String = "DateiformatFilter"
  Public Const DebugBereichAnzeigenPropertyName As String = "DebugBereichAnzeigen"
  Public Const ERechPaketLizenziertPropertyName As String = "ERechPaketLizenziert"
  Public Const FensterTitelPropertyName As String = "FensterTitel"
  Public Const InfoAnzeigePropertyName As String = "InfoAnzeige"
  Public Const ProjektePropertyName As String = "Projekte"
  Public Const SelectedDokumentGUIDPropertyName As String = "SelectedDokumentGUID"
  Public Const SelectedKategoriePropertyName As String = "SelectedKategorie"
  Public Const SelectedPrjRepNrPropertyName As String = "SelectedPrjRepNr"
  Public Const SelectedProjektPropertyName As String = "SelectedProjekt"
  Public Const UebernahmeButtonsAnzeigenPropertyName As String = "UebernahmeButtonsAnzeigen"
  Public Const VisiblePrjRepNrPropertyName As String = "VisiblePrjRepNr"
  Public Const VisibleProjektPropertyName As String = "VisibleProjekt"
  Public Const ZwischenablageErlaubtPropertyName As String = "ZwischenablageErlaubt"

  ''' <summary>
  ''' Starts as a non-null instance, so AdressBezeichnung returns an empty string only after Adresse
  ''' has been set to Nothing.
  ''' </summary>
  Private _Adresse As New Common.VB.Data.Entities.Adresse
  Private _AdresseIstMitarbeiter As Boolean = False
  Private _DateiformatFilter As String = ""
  Private _DebugBereichAnzeigen As Boolean = False
  ''' <summary>
  ''' The lookup dictionaries stay Nothing until their property is first read. Each is then filled
  ''' once and reused.
  ''' </summary>
  Private _DokumentHinzufuegeAktionen As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
  Private _DokumentVorschauVM As DokumentVorschauViewModel = Nothing
  Private _Einstellungen As XWinArchivDMSGlobalEinstellungen
  Private _ERechPaketLizenziert As Boolean = False
  Private _FensterTitel As String = ""
  Private _HtmlRenderings As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
  ''' <summary>
  ''' Holds the banner messages. AddToInfoAnzeige keeps it free of case-insensitive duplicates, and
  ''' InfoAnzeige joins the messages for display.
  ''' </summary>
  Private _InfoAnzeigeListe As New List(Of String)
  Private _MerklistenSchliessAktionen As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
  Private _PdfRenderings As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
  Private _Projekte As New ObjectModel.ObservableCollection(Of IVormaske)
  Private _SelectedDokumentGUID As String = ""
  Private _SelectedKategorie As KategorieViewModel = Nothing
  Private _SelectedProjekt As IVormaske = Nothing
  Private _UebernahmeButtonsAnzeigen As Boolean = False
  Private _VisibleProjekt As IVormaske = Nothing
  Private _ZwischenablageErlaubt As Boolean = False
  Private _ÜbernommeneDokumente As New List(Of Dokument)

  ''' <summary>
  ''' Only stores the settings. They are read later, when DokumentVorschauVM is first accessed.
  ''' </summary>
  Public Sub New(pEinstellungen As XWinArchivDMSGlobalEinstellungen)

    _Einstellungen = pEinstellungen

  End Sub

  ''' <summary>
  ''' The employee flag takes precedence over the address group. Any group not listed falls back to
  ''' the text of AdressePropertyName, "Adresse". Both the Adresse and the AdresseIstMitarbeiter
  ''' setters raise this name, because the label depends on both.
  ''' </summary>
  Public ReadOnly Property AdressBezeichnung As String
    Get
      If IsNothing(Adresse) Then
        Return String.Empty
      ElseIf AdresseIstMitarbeiter Then
        Return "Mitarbeiter"
      Else
        Select Case Adresse.Adressgruppe
          Case EnumAdressgruppe.Kunde
            Return "Kunde"
          Case EnumAdressgruppe.Lieferant
            Return "Lieferant"
          Case EnumAdressgruppe.Architekt
            Return "Architekt"
          Case EnumAdressgruppe.Interessent
            Return "Interessent"
          Case Else
            Return AdressePropertyName
        End Select
      End If
    End Get
  End Property

  Public Property Adresse As Common.VB.Data.Entities.Adresse
    Get
      Return _Adresse
    End Get
    Set(value As Common.VB.Data.Entities.Adresse)
      ' There is no equality check here, so assigning the same instance again still raises both
      ' notifications.
      _Adresse = value
      OnPropertyChanged(AdressePropertyName)
      OnPropertyChanged(AdressBezeichnungPropertyName)
    End Set
  End Property

  Public Property AdresseIstMitarbeiter As Boolean
    Get
      Return _AdresseIstMitarbeiter
    End Get
    Set(value As Boolean)
      ' Notifications are raised only on a real change, which avoids needless binding refreshes.
      If value <> _AdresseIstMitarbeiter Then
        _AdresseIstMitarbeiter = value
        OnPropertyChanged(AdresseIstMitarbeiterPropertyName)
        OnPropertyChanged(AdressBezeichnungPropertyName)
      End If
    End Set
  End Property

  Public Property DateiformatFilter As String
    Get
      Return _DateiformatFilter
    End Get
    Set(value As String)
      ' String.Equals compares ordinally and treats Nothing and an empty string as different, so
      ' switching between them counts as a change.
      If Not String.Equals(value, _DateiformatFilter) Then
        _DateiformatFilter = value
        OnPropertyChanged(DateiformatFilterPropertyName)
      End If
    End Set
  End Property

  Public Property DebugBereichAnzeigen As Boolean
    Get
      Return _DebugBereichAnzeigen
    End Get
    Set(value As Boolean)
      If value <> _DebugBereichAnzeigen Then
        _DebugBereichAnzeigen = value
        OnPropertyChanged(DebugBereichAnzeigenPropertyName)
      End If
    End Set
  End Property

  Public ReadOnly Property DokumentHinzufuegeAktionen As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
    Get
      ' Built once. Later reads return the same dictionary instance.
      If IsNothing(_DokumentHinzufuegeAktionen) Then
        _DokumentHinzufuegeAktionen = New Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
        ' Adds one entry per enum value, mapping the value to the text from GetEnumDescription.
        ' This lets a selector bind to the value and show the description.
        [Enum].GetValues(GetType(XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion)).Cast(Of XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion).ToList.ForEach(Sub(enu)
                                                                                                                                                                                            _DokumentHinzufuegeAktionen.Add(enu, enu.GetEnumDescription)
                                                                                                                                                                                          End Sub)
      End If
      Return _DokumentHinzufuegeAktionen
    End Get
  End Property

  Public ReadOnly Property DokumentVorschauVM As DokumentVorschauViewModel
    Get
      ' Created once from the settings' PdfRenderingEnum and the current ERechPaketLizenziert.
      ' Changing either afterwards does not reach an instance that already exists, so the licence
      ' flag must be set before the first read.
      If IsNothing(_DokumentVorschauVM) Then
        _DokumentVorschauVM = New DokumentVorschauViewModel With {.PdfRendering = Einstellungen.PdfRenderingEnum, .IsTextSearchEnabled = True, .IsXRechDocViewerEnabled = ERechPaketLizenziert}
      End If
      Return _DokumentVorschauVM
    End Get
  End Property

  Public ReadOnly Property Einstellungen As XWinArchivDMSGlobalEinstellungen
    Get
      Return _Einstellungen
    End Get
  End Property

  Public Property ERechPaketLizenziert As Boolean
    Get
      Return _ERechPaketLizenziert
    End Get
    Set(value As Boolean)
      If value <> _ERechPaketLizenziert Then
        _ERechPaketLizenziert = value
        OnPropertyChanged(ERechPaketLizenziertPropertyName)
      End If
    End Set
  End Property

  Public Property FensterTitel As String
    Get
      Return _FensterTitel
    End Get
    Set(value As String)
      If Not String.Equals(value, _FensterTitel) Then
        _FensterTitel = value
        OnPropertyChanged(FensterTitelPropertyName)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Same lazy scheme as DokumentHinzufuegeAktionen, keyed by the HTML rendering options.
  ''' </summary>
  Public ReadOnly Property HtmlRenderings As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
    Get
      If IsNothing(_HtmlRenderings) Then
        _HtmlRenderings = New Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
        [Enum].GetValues(GetType(XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering)).Cast(Of XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering).ToList.ForEach(Sub(enu)
                                                                                                                                                                    _HtmlRenderings.Add(enu, enu.GetEnumDescription)
                                                                                                                                                                  End Sub)
      End If
      Return _HtmlRenderings
    End Get
  End Property

  Public ReadOnly Property InfoAnzeige As String
    Get
      ' Sorted with the default string comparer, so the order does not depend on insertion order.
      ' For example, "Zeta" added before "Alpha" yields "Alpha +++ Zeta". An empty list yields an
      ' empty string.
      Return String.Join(" +++ ", _InfoAnzeigeListe.OrderBy(Function(strInfo) strInfo))
    End Get
  End Property

  ''' <summary>
  ''' Same lazy scheme, keyed by the bookmark-list close actions.
  ''' </summary>
  Public ReadOnly Property MerklistenSchliessAktionen As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
    Get
      If IsNothing(_MerklistenSchliessAktionen) Then
        _MerklistenSchliessAktionen = New Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
        [Enum].GetValues(GetType(XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion)).Cast(Of XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion).ToList.ForEach(Sub(enu)
                                                                                                                                                                                          _MerklistenSchliessAktionen.Add(enu, enu.GetEnumDescription)
                                                                                                                                                                                        End Sub)
      End If
      Return _MerklistenSchliessAktionen
    End Get
  End Property

  ''' <summary>
  ''' Same lazy scheme, keyed by the PDF rendering options.
  ''' </summary>
  Public ReadOnly Property PdfRenderings As Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
    Get
      If IsNothing(_PdfRenderings) Then
        _PdfRenderings = New Dictionary(Of XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
        [Enum].GetValues(GetType(XWinArchivDMSGlobalEinstellungen.EnumPdfRendering)).Cast(Of XWinArchivDMSGlobalEinstellungen.EnumPdfRendering).ToList.ForEach(Sub(enu)
                                                                                                                                                                  _PdfRenderings.Add(enu, enu.GetEnumDescription)
                                                                                                                                                                End Sub)
      End If
      Return _PdfRenderings
    End Get
  End Property

  Public Property Projekte As ObjectModel.ObservableCollection(Of IVormaske)
    Get
      Return _Projekte
    End Get
    Set(value As ObjectModel.ObservableCollection(Of IVormaske))
      ' Replacing the collection leaves SelectedProjekt and VisibleProjekt unchanged. Only the
      ' PrjRepNr setters look items up in the current collection.
      _Projekte = value
      OnPropertyChanged(ProjektePropertyName)
    End Set
  End Property

  Public Property SelectedDokumentGUID As String
    Get
      Return _SelectedDokumentGUID
    End Get
    Set(value As String)
      If Not String.Equals(value, _SelectedDokumentGUID) Then
        _SelectedDokumentGUID = value
        OnPropertyChanged(SelectedDokumentGUIDPropertyName)
      End If
    End Set
  End Property

  Public Property SelectedKategorie As KategorieViewModel
    Get
      Return _SelectedKategorie
    End Get
    Set(value As KategorieViewModel)
      _SelectedKategorie = value
      OnPropertyChanged(SelectedKategoriePropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Builds a composite key: "R" when the project is a repair, otherwise "P", followed by PrjRepNr.
  ''' For example, a repair with PrjRepNr "1234" gives "R1234".
  ''' </summary>
  Public Property SelectedPrjRepNr As String
    Get
      If Not IsNothing(SelectedProjekt) Then
        Return If(SelectedProjekt.IstReparatur, "R", "P") & SelectedProjekt.PrjRepNr
      End If
      Return String.Empty
    End Get
    Set(value As String)
      ' Reverses the key format. Mid drops the first character, and only an upper-case "R" prefix
      ' marks a repair. For example, "P0815" gives strVal "0815" and blnVal False, and "r0815" is
      ' also read as a non-repair. If no project matches, SelectedProjekt becomes Nothing.
      Dim strVal As String = Mid(value, 2)
      Dim blnVal As Boolean = String.Equals(Left(value, 1), "R")
      SelectedProjekt = Projekte.FirstOrDefault(Function(p) String.Equals(p.PrjRepNr, strVal) And p.IstReparatur = blnVal)
    End Set
  End Property

  Public Property SelectedProjekt As IVormaske
    Get
      Return _SelectedProjekt
    End Get
    Set(value As IVormaske)
      ' Always raises both names, because the string key is derived from this object and bindings
      ' on either form must refresh.
      _SelectedProjekt = value
      OnPropertyChanged(SelectedProjektPropertyName)
      OnPropertyChanged(SelectedPrjRepNrPropertyName)
    End Set
  End Property

  Public Property UebernahmeButtonsAnzeigen As Boolean
    Get
      Return _UebernahmeButtonsAnzeigen
    End Get
    Set(value As Boolean)
      If value <> _UebernahmeButtonsAnzeigen Then
        _UebernahmeButtonsAnzeigen = value
        OnPropertyChanged(UebernahmeButtonsAnzeigenPropertyName)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Uses the same key scheme as SelectedPrjRepNr, but applies it to the separately tracked visible
  ''' project.
  ''' </summary>
  Public Property VisiblePrjRepNr As String
    Get
      If Not IsNothing(VisibleProjekt) Then
        Return If(VisibleProjekt.IstReparatur, "R", "P") & VisibleProjekt.PrjRepNr
      End If
      Return String.Empty
    End Get
    Set(value As String)
      ' Same parsing as in SelectedPrjRepNr: first character "R" means repair, the rest is the
      ' number, and no match clears VisibleProjekt.
      Dim strVal As String = Mid(value, 2)
      Dim blnVal As Boolean = String.Equals(Left(value, 1), "R")
      VisibleProjekt = Projekte.FirstOrDefault(Function(p) String.Equals(p.PrjRepNr, strVal) And p.IstReparatur = blnVal)
    End Set
  End Property

  Public Property VisibleProjekt As IVormaske
    Get
      Return _VisibleProjekt
    End Get
    Set(value As IVormaske)
      ' No equality check here either. The string form VisiblePrjRepNr is reported together with
      ' the object.
      _VisibleProjekt = value
      OnPropertyChanged(VisibleProjektPropertyName)
      OnPropertyChanged(VisiblePrjRepNrPropertyName)
    End Set
  End Property

  Public Property ZwischenablageErlaubt As Boolean
    Get
      Return _ZwischenablageErlaubt
    End Get
    Set(value As Boolean)
      If value <> _ZwischenablageErlaubt Then
        _ZwischenablageErlaubt = value
        OnPropertyChanged(ZwischenablageErlaubtPropertyName)
      End If
    End Set
  End Property

  Public ReadOnly Property ÜbernommeneDokumente As List(Of Dokument)
    Get
      ' Recreated if it is ever Nothing. Callers modify the returned list directly, and no change
      ' notification is raised for that.
      If IsNothing(_ÜbernommeneDokumente) Then
        _ÜbernommeneDokumente = New List(Of Dokument)
      End If
      Return _ÜbernommeneDokumente
    End Get
  End Property

  ''' <summary>
  ''' Raising InfoAnzeige after clearing makes bound views show the empty banner.
  ''' </summary>
  Public Sub ClearInfoAnzeige()
    _InfoAnzeigeListe.Clear()
    OnPropertyChanged(InfoAnzeigePropertyName)
  End Sub

  Public Sub AddToInfoAnzeige(pstrInfo As String)
    ' The duplicate check ignores case. After "Fehler" has been added, "FEHLER" is skipped and the
    ' first spelling stays. A notification is raised only when something is actually added.
    If Not _InfoAnzeigeListe.Contains(pstrInfo, StringComparer.OrdinalIgnoreCase) Then
      _InfoAnzeigeListe.Add(pstrInfo)
      OnPropertyChanged(InfoAnzeigePropertyName)
    End If
  End Sub

End Class
End Namespace
