' View model of the main window, which collects copy entries that take selected drone measurement
' values onto selected positions of the own project. CommandConfirm checks the selections and sums
' the selected drone values. It writes the sum into the actual or target quantity of each selected
' own position, as AppSettings.Menge decides, then appends a VonNachListenKlasse entry to
' VonNachListen and clears the selections. CommandClose turns all collected entries into XML
' through KalkWerteKopierenXML and writes it to XMLDateiPfad. VonNachListen and XMLDateiPfad must
' be set from outside before these commands run, and errors are shown in a message box rather than
' thrown.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports DrohnenAufmass.Renralio

Namespace ViewModels
''' <summary>
''' One drone measurement. When it is selected, its Value is converted with CDbl and summed, so it
''' must be numeric in the current culture; empty values are skipped.
''' </summary>
Public Class DrohnenDaten
  Public Property Key As String
  Public Property Value As String
  Public Property Unit As String
  Public Property IsSelected As Boolean
End Class

Public Class MainWindowViewModel
  Inherits PropertyChangedBase

  Public Const EigeneProjektInfoPropertyName = "EigeneProjektInfo"
  Public Const FremdProjektInfoPropertyName = "FremdProjektInfo"
  Public Const KopiereFremdPropertyName = "KopiereFremd"
  Public Const DateiPfadPropertyName = "DateiPfad"
  Public Const KundenAdressePropertyName = "KundenAdresse"
  Public Const KopiereLohnPropertyName = "KopiereLohn"
  Public Const KopiereMaterialPropertyName = "KopiereMaterial"
  Private _EigeneProjektInfo As String
  Private _EigeneProjektPositionen As ProjektPositionenViewModel
  Private _FremdProjektInfo As String
  Private _FremdProjektPositionen As ProjektPositionenViewModel
  Private _KopiereFremd As Boolean
  Private _DateiPfad As String
  Private _KundenAdresse As String
  Private _DatenWerteViewModel As DatenWerteViewModel = New DatenWerteViewModel()
  Private _KopiereLohn As Boolean
  Private _KopiereMaterial As Boolean
  ''' <summary>
  ''' Stays empty until CommandClose builds the XML, and is exposed read-only through
  ''' PosWerteKopierenXMLText.
  ''' </summary>
  Private _PosWerteKopierenXMLText As String = ""
  Private _VonNachListen As List(Of Classes.VonNachListenKlasse)
  Private _XMLDateiPfad As String

  Public Property EigeneProjektInfo As String
    Get
      Return _EigeneProjektInfo
    End Get
    Set(value As String)
      _EigeneProjektInfo = value
      OnPropertyChanged(EigeneProjektInfoPropertyName)
    End Set
  End Property

  Public Property EigeneProjektPositionen As ProjektPositionenViewModel
    Get
      Return _EigeneProjektPositionen
    End Get
    Set(value As ProjektPositionenViewModel)
      _EigeneProjektPositionen = value
      ' Loaded fills it after the DataContext is set, and the position grid binds to it.
      OnPropertyChanged("EigeneProjektPositionen")
    End Set
  End Property

  Public Property FremdProjektInfo As String
    Get
      Return _FremdProjektInfo
    End Get
    Set(value As String)
      _FremdProjektInfo = value
      OnPropertyChanged(FremdProjektInfoPropertyName)
    End Set
  End Property

  Public Property FremdProjektPositionen As ProjektPositionenViewModel
    Get
      Return _FremdProjektPositionen
    End Get
    Set(value As ProjektPositionenViewModel)
      _FremdProjektPositionen = value
    End Set
  End Property

  Public Property DatenWerteViewModel As DatenWerteViewModel
    Get
      Return _DatenWerteViewModel
    End Get
    Set(value As DatenWerteViewModel)
      _DatenWerteViewModel = value
    End Set
  End Property

  Public Property KopiereFremd As Boolean
    Get
      Return _KopiereFremd
    End Get
    Set(value As Boolean)
      _KopiereFremd = value
      OnPropertyChanged(KopiereFremdPropertyName)
    End Set
  End Property

  Public Property DateiPfad As String
    Get
      Return _DateiPfad
    End Get
    Set(value As String)
      _DateiPfad = value
      OnPropertyChanged(DateiPfadPropertyName)
    End Set
  End Property

  Public Property KundenAdresse As String
    Get
      Return _KundenAdresse
    End Get
    Set(value As String)
      _KundenAdresse = value
      OnPropertyChanged(KundenAdressePropertyName)
    End Set
  End Property

  Public Property KopiereLohn As Boolean
    Get
      Return _KopiereLohn
    End Get
    Set(value As Boolean)
      _KopiereLohn = value
      OnPropertyChanged(KopiereLohnPropertyName)
    End Set
  End Property

  Public Property KopiereMaterial As Boolean
    Get
      Return _KopiereMaterial
    End Get
    Set(value As Boolean)
      _KopiereMaterial = value
      OnPropertyChanged(KopiereMaterialPropertyName)
    End Set
  End Property

  Public ReadOnly Property PosWerteKopierenXMLText As String
    Get
      Return _PosWerteKopierenXMLText
    End Get
  End Property

  Public Property VonNachListen As List(Of Classes.VonNachListenKlasse)
    Get
      Return _VonNachListen
    End Get
    Set(value As List(Of Classes.VonNachListenKlasse))
      _VonNachListen = value
    End Set
  End Property

  Public Property XMLDateiPfad As String
    Get
      Return _XMLDateiPfad
    End Get
    Set(value As String)
      _XMLDateiPfad = value
    End Set
  End Property

  Public Sub CommandCancel()

  End Sub

  Public Sub CommandClose()
    Try
      ' CreateXMLText shows its own error and returns an empty string on failure, in which case no
      ' file is written.
      _PosWerteKopierenXMLText = Classes.KalkWerteKopierenXML.CreateXMLText(VonNachListen)
      If Not String.IsNullOrEmpty(_PosWerteKopierenXMLText) Then
        'XML-Werte ablegen
        Dim strXmlDateiPfad = _XMLDateiPfad
        ' A read-only file would make WriteAllText fail, so the attribute is cleared first; a
        ' missing file is simply created.
        If File.Exists(strXmlDateiPfad) Then FileHelper.SetFileAttributeReadOnly(strXmlDateiPfad, False)
        File.WriteAllText(strXmlDateiPfad, _PosWerteKopierenXMLText, System.Text.Encoding.UTF8)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Public Sub CommandConfirm()
    Try
      Dim strFehlerTexte = TesteEingaben()
      If Not String.IsNullOrEmpty(strFehlerTexte) Then
        CdMsgBox.ShowMsg(strFehlerTexte, "Eingaben geprüft",MessageBoxButton.OK,MessageBoxImage.None, MessageBoxResult.None)
        Return 
      End If
      Dim dblSollMenge As Double = 0
      ' Empty values are skipped; for example, selected values 1.234 and 2.1 sum to 3.334, which
      ' rounds to 3.33 on the next line.
      Me.DatenWerteViewModel.SelectedDrohnenDatens.ToList.ForEach(Sub(drohnenDaten) If Not String.IsNullOrEmpty(drohnenDaten.Value) Then dblSollMenge += CDbl(drohnenDaten.Value))
      dblSollMenge = Math.Round(dblSollMenge, 2)
      Select Case Classes.AppSettings.Instance.Menge
        Case "IST"
          ' For any Menge other than IST or SOLL, no position is changed here, and the Case Else
          ' below then aborts before an entry is added.
          EigeneProjektPositionen.SelektierteProjektPositionen.ForEach(Sub(vmStuff) vmStuff.Model.IstMenge = dblSollMenge)
        Case "SOLL"
          EigeneProjektPositionen.SelektierteProjektPositionen.ForEach(Sub(vmStuff) vmStuff.Model.SollMenge = dblSollMenge)
      End Select
      ' The entry is built from the current selections before they are cleared at the end.
      ' SollMenge always receives the sum, and IstMenge receives it only in the IST case.
      Dim VonNach As New Classes.VonNachListenKlasse() With {.PrjPosNachListe = EigeneProjektPositionen.SelektierteProjektPositionen,
        .PrjPosVonListe = FremdProjektPositionen.SelektierteProjektPositionen, .KopiereMaterial = KopiereMaterial,
        .KopiereFremd = KopiereFremd, .KopiereLohn = KopiereLohn, .SollMenge = dblSollMenge}
      Select Case Classes.AppSettings.Instance.Menge
        Case "IST"
          VonNach.IstMenge = dblSollMenge
        Case "SOLL"
          VonNach.SollMenge = dblSollMenge
        Case Else
          Throw New Exception
      End Select
      ' VonNachListen must already hold a list, because the entry is added to it here;
      ' CommandClose later writes all collected entries.
      VonNachListen.Add(VonNach)
      ' Clearing both selections prepares the window for the next entry, while the quantities
      ' already written to the positions stay.
      EigeneProjektPositionen.ClearSelection
      DatenWerteViewModel.ClearSelection
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the collected messages, one per line, or an empty string when the inputs are accepted.
  ''' </summary>
  Private Function TesteEingaben() As String
    Dim strReturn As String = ""
    Try
      Dim strError As String = ""
      ' Only a missing selection list is reported; an empty one passes and leads to a quantity of
      ' 0.
      If DatenWerteViewModel.SelectedDrohnenDatens Is Nothing Then strError &= "Es wurde keine Position in den Drohnendaten gewählt." & vbNewLine
      If EigeneProjektPositionen.SelektierteProjektPositionen.Count = 0 Then strError &= "Es wurde(n) keine Position(en) im Zielprojekt gewählt." & vbNewLine
      strReturn = strError
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
    Return strReturn
  End Function
End Class
End Namespace
