' Drives a project-assistant window in which the user picks services (Leistungen), articles or
' titles from the selected goods/service group and adds them as new project positions, then
' returns those positions as XML text. Child view models raise property changes and MVVM Light
' messenger messages; this class handles them by reading and writing the repositories and the
' Konfig title list, then feeding the results back into the child lists. The constructor must run
' in a fixed order: store the repositories, load the user rights and the root group, build the
' child view models, start the loads, and only then subscribe the handlers. The active tab, held
' in TabIndex as 0, 1 or 2, decides which child list is reloaded, saved or read for selections.
' Confirming merges the still-selected entries at the drop target and serialises the new
' positions.
Imports System.ComponentModel
Imports System.Threading
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Windows
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports Common.Interfaces
Imports Common.ExtensionMethods
Imports MeldaRo.Interfaces
Imports MeldaRo.Entities
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Views
Imports ProjektAssistent.Converters
Imports ProjektAssistent.Messages
Imports System.Threading.Tasks
Namespace ViewModels
Partial Public Class MainWindowViewModel
   Inherits Common.Classes.PropertyChangedBase

   ''' <summary>
   ''' Tab positions of the three source lists; every Select Case on TabIndex dispatches on these
   ''' values, so they must match the order of the tabs in the view.
   ''' </summary>
   Private Const TabIndexLeistungen As Integer = 0
   Private Const TabIndexArtikel As Integer = 1
   Private Const TabIndexTitel As Integer = 2

   ''' <summary>
   ''' Names passed to OnPropertyChanged; each must equal its property's name exactly, or bindings
   ''' to that property will not refresh.
   ''' </summary>
   Public Const AlleProjektPosVMPropertyName As String = "AlleProjektPosVM"
   Public Const ArtikelListVMPropertyName As String = "ArtikelListVM"
   Public Const BenutzerNrPropertyName As String = "BenutzerNr"
   Public Const NeueProjektPosVMPropertyName As String = "NeueProjektPosVM"
   Public Const LeistungenVMPropertyName As String = "LeistungenVM"
   Public Const TabIndexPropertyName As String = "TabIndex"
   Public Const TabIndexPreviewPropertyName As String = "TabIndexPreview"
   Public Const TitelListVMPropertyName As String = "TitelListVM"
   Public Const WLGruppeVMPropertyName As String = "WLGruppeVM"

   ''' <summary>
   ''' Created once per process when the class is first used and shared by all instances; CloseDlg
   ''' uses it as the messenger token, so only listeners registered with this exact token receive
   ''' the close request.
   ''' </summary>
   Public Shared ReadOnly ViewModelId As String = Guid.NewGuid.ToString.ToUpper

   'Repositories
   '============

   Private ReadOnly Property WLGruppeRepo As IWLGruppeRepository
   ''' <summary>
   ''' Read-only auto-properties; the constructor fills them through their backing fields
   ''' (_LeistRepo and so on), which Visual Basic allows for read-only auto-properties.
   ''' </summary>
   Private ReadOnly Property LeistRepo As ILeistungRepository
   Private ReadOnly Property ArtikelRepo As IArtikelRepository
   Private ReadOnly Property ProjektPosRepo As IProjektPositionRepository
   Private ReadOnly Property ArtikelRhflgRepo As IArtikelReihenfolgeRepository
   Private ReadOnly Property LeistRhflgRepo As ILeistungReihenfolgeRepository
   Private ReadOnly Property WdPasswdRepo As IVelvelor_PasswdRepository

   ''' <summary>
   ''' Supplies the user-specific order flag, the position colours and the stored title list that
   ''' TitelAktualisieren and the title save methods read and write.
   ''' </summary>
   Private ReadOnly Property Konfig As Konfig
   Private Property CancellationTokenSource As CancellationTokenSource

   Private _TitelListVM As TitelCollectionViewModel
   ''' <summary>
   ''' Property changes on this instance are also watched by Evt_TitelListVM_PropertyChanged, which
   ''' acts only on this exact instance.
   ''' </summary>
   Public Property TitelListVM As TitelCollectionViewModel
      Get
         Return _TitelListVM
      End Get
      Set(ByVal value As TitelCollectionViewModel)
         _TitelListVM = value
         OnPropertyChanged(TitelListVMPropertyName)
      End Set
   End Property

   Private _WLGruppeVM As WLGruppeViewModel
   ''' <summary>
   ''' AddEventHandlers subscribes to PropertyChanged on the instance stored here, so replacing it
   ''' afterwards leaves the new instance without a handler.
   ''' </summary>
   Public Property WLGruppeVM As WLGruppeViewModel
      Get
         Return _WLGruppeVM
      End Get
      Set(ByVal value As WLGruppeViewModel)
         _WLGruppeVM = value
         OnPropertyChanged(WLGruppeVMPropertyName)
      End Set
   End Property

   Private _LeistungenVM As LeistungCollectionViewModel
   Public Property LeistungenVM As LeistungCollectionViewModel
      Get
         Return _LeistungenVM
      End Get
      Set(ByVal value As LeistungCollectionViewModel)
         _LeistungenVM = value
         OnPropertyChanged(LeistungenVMPropertyName)
      End Set
   End Property

   Private _ArtikelListVM As ArtikelCollectionViewModel
   Public Property ArtikelListVM As ArtikelCollectionViewModel
      Get
         Return _ArtikelListVM
      End Get
      Set(ByVal value As ArtikelCollectionViewModel)
         _ArtikelListVM = value
         OnPropertyChanged(ArtikelListVMPropertyName)
      End Set
   End Property

   Private _AlleProjektPosVM As ProjektPositionCollectionViewModel
   ''' <summary>
   ''' Holds the project's existing positions; its PosDictFunc is also used by Cmd_Confirm to turn
   ''' the new positions into dictionaries for the XML.
   ''' </summary>
   Public Property AlleProjektPosVM As ProjektPositionCollectionViewModel
      Get
         Return _AlleProjektPosVM
      End Get
      Set(ByVal value As ProjektPositionCollectionViewModel)
         _AlleProjektPosVM = value
         OnPropertyChanged(AlleProjektPosVMPropertyName)
      End Set
   End Property

   Private _NeueProjektPosVM As ProjektPositionCollectionViewModel
   ''' <summary>
   ''' Receives the positions being added; the drop target row marks where Cmd_Confirm and the title
   ''' dialog insert entries, and it is left out of the XML.
   ''' </summary>
   Public Property NeueProjektPosVM As ProjektPositionCollectionViewModel
      Get
         Return _NeueProjektPosVM
      End Get
      Set(ByVal value As ProjektPositionCollectionViewModel)
         _NeueProjektPosVM = value
         OnPropertyChanged(NeueProjektPosVMPropertyName)
      End Set
   End Property

   Private _BenutzerNr As Integer
   ''' <summary>
   ''' Also used as the owner of saved orders when Konfig.ReihenfolgeBenutzerSpez is set, and 999
   ''' makes the constructor create supervisor rights instead of loading them.
   ''' </summary>
   Public Property BenutzerNr As Integer
      Get
         Return _BenutzerNr
      End Get
      Set(ByVal value As Integer)
         _BenutzerNr = value
         OnPropertyChanged(BenutzerNrPropertyName)
      End Set
   End Property

#Region "Commands"

   ''' <summary>
   ''' The commands are created once at construction and bound to private handlers, so the view can
   ''' bind to them before any data is loaded.
   ''' </summary>
   Public ReadOnly Property CancelCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Cancel)
   Public ReadOnly Property ConfirmCommand As RelayCommand(Of Boolean) = New RelayCommand(Of Boolean)(AddressOf Cmd_Confirm)
   Public ReadOnly Property TabIndexChangingCommand As New RelayCommand(Of RoutedEventArgs)(AddressOf Cmd_TabIndexChanging)

#End Region   'Commands

   ''' <summary>
   ''' Closing is done by the view that listens on ViewModelId; the third CloseMessage argument is
   ''' passed as Nothing.
   ''' </summary>
   Private Sub CloseDlg(pDialogResult As Boolean?)
      Dim msg As New CloseMessage(Me, pDialogResult, Nothing)
      Messenger.Default.Send(Of CloseMessage)(msg, ViewModelId)
   End Sub

   ''' <summary>
   ''' Stays empty until Cmd_Confirm writes the generated XML here; callers read it through the
   ''' read-only property after the dialog closes.
   ''' </summary>
   Private _ProjektPosXMLText As String = ""
   Public ReadOnly Property ProjektPosXMLText() As String
      Get
         Return _ProjektPosXMLText
      End Get
   End Property

   ''' <summary>
   ''' True while any of the three child lists is still saving; it checks them in a fixed order and
   ''' returns on the first busy one.
   ''' </summary>
   Public ReadOnly Property IsBusySaving As Boolean
      Get
         If LeistungenVM.IsBusySaving Then Return True
         If ArtikelListVM.IsBusySaving Then Return True
         If TitelListVM.IsBusySaving Then Return True
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Asks only the list of the active tab, so an order change on a tab that is not visible is not
   ''' reported; an out-of-range TabIndex gives False.
   ''' </summary>
   Public ReadOnly Property ReihenfolgeGeaendert As Boolean
      Get
         Dim bolRet As Boolean = False

         Try
            Select Case TabIndex
               Case TabIndexLeistungen
                  bolRet = LeistungenVM.ReihenfolgeGeaendert
               Case TabIndexArtikel
                  bolRet = ArtikelListVM.ReihenfolgeGeaendert
               Case TabIndexTitel
                  bolRet = TitelListVM.ReihenfolgeGeaendert
            End Select

         Catch ex As Exception
            ' An error is shown to the user and the getter then returns False rather than throwing
            ' into the binding.
            DialogService.Instance.ShowErr(ex)
         End Try

         Return bolRet
      End Get
   End Property

   Public Property TabIndex As Integer
      Get
         Return _TabIndex
      End Get
      Set(ByVal value As Integer)
         ' Setting the same value again raises no change notification, which keeps bound tab
         ' controls from re-entering their change logic.
         If value = _TabIndex Then Return
         _TabIndex = value
         OnPropertyChanged(TabIndexPropertyName)
      End Set
   End Property
   Private _TabIndex As Integer

   Public Property TabIndexPreview As Integer
      Get
         Return _TabIndexPreview
      End Get
      Set(ByVal value As Integer)
         ' Same no-op guard as TabIndex; Evt_WLGruppeVM_PropertyChanged resets this to the first
         ' tab after a group change on the title tab.
         If value = _TabIndexPreview Then Return
         _TabIndexPreview = value
         OnPropertyChanged(TabIndexPreviewPropertyName)
      End Set
   End Property
   Private _TabIndexPreview As Integer

   ''' <summary>
   ''' Builds the German label used in the order-change question; only Leistungen has a distinct
   ''' singular, so TabIndexArtikel or TabIndexTitel give the same text either way, and an unknown
   ''' index gives an empty string.
   ''' </summary>
   Public ReadOnly Property TabInhaltBez(pintTabIndex As Integer, pbolPlural As Boolean) As String
      Get
         Dim strTabInhaltBez As String = ""
         Select Case pintTabIndex
            Case TabIndexArtikel
               strTabInhaltBez = "Artikel"
            Case TabIndexLeistungen
               strTabInhaltBez = If([pbolPlural], "Leistungen", "Leistung")
            Case TabIndexTitel
               strTabInhaltBez = "Titel"
         End Select
         Return strTabInhaltBez
      End Get
   End Property

   Public Sub New(ByVal pWLGruppeRepo As IWLGruppeRepository,
                  ByVal pLeistRepo As ILeistungRepository, ByVal pArtikelRepo As IArtikelRepository,
                  ByVal pProjektPosRepo As IProjektPositionRepository,
                  ByVal pLeistRhflgRepo As ILeistungReihenfolgeRepository, ByVal pArtikelRhflgRepo As IArtikelReihenfolgeRepository,
                  ByVal pKonfig As Konfig,
                  ByVal pblnMitAufmass As Boolean, ByVal pstrPrjNr As String, ByVal pintVariante As Integer, ByVal pintLfdNr As Integer, pintBenutzerNr As Integer, pWdPasswdRepo As IVelvelor_PasswdRepository)

      ' Any exception is shown and swallowed, so a failed construction still yields an object
      ' whose later members may find some child view models unset.
      Try
         Me._WLGruppeRepo = pWLGruppeRepo
         Me._LeistRepo = pLeistRepo
         Me._ArtikelRepo = pArtikelRepo
         Me._ProjektPosRepo = pProjektPosRepo
         Me._LeistRhflgRepo = pLeistRhflgRepo
         Me._ArtikelRhflgRepo = pArtikelRhflgRepo
         Me._Konfig = pKonfig

         ' Written to the field directly so no PropertyChanged is raised while the view model is
         ' still being built.
         Me._BenutzerNr = pintBenutzerNr
         Me._WdPasswdRepo = pWdPasswdRepo
         Dim mVelvelor_Passwd As Velvelor_Passwd
         Dim mobjWLGruppe As WLGruppe
         Dim strErrMsg As String = ""

         ' User number 999 gets rights built by Velvelor_Passwd.CreateSupervisor; every other
         ' number is looked up in the password repository, and a lookup error is shown but
         ' construction continues with whatever was returned.
         If Me.BenutzerNr = 999 Then
            mVelvelor_Passwd = Velvelor_Passwd.CreateSupervisor
         Else
            mVelvelor_Passwd = WdPasswdRepo.GetByNummer(BenutzerNr, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
               DialogService.Instance.ShowMsg("Fehler beim Laden der Benutzerrechte aus der Datenbank", "Fehlermeldung", String.Concat("Fehler beim Laden der Benutzerrechte aus der Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details", MsgButton.OK, MsgImage.Error)
            End If
         End If

         ' An empty group name is passed to get the starting group that WLGruppeVM will display;
         ' its children are the selectable groups.
         mobjWLGruppe = WLGruppeRepo.GetByGruppe("", strErrMsg)
         If Not String.IsNullOrEmpty(strErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Laden der Waren-/Leistungsgruppen aus der Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Laden der Waren-/Leistungsgruppen aus der Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)
         End If

         ' The child lists start empty; the Boolean pblnMitAufmass is passed on to the lists and
         ' to both position collections, and only the Leistungen list receives the user rights.
         WLGruppeVM = New WLGruppeViewModel(mobjWLGruppe, Me.Konfig)
         ArtikelListVM = New ArtikelCollectionViewModel(New List(Of Artikel), pblnMitAufmass)
         LeistungenVM = New LeistungCollectionViewModel(New List(Of Leistung), pblnMitAufmass, mVelvelor_Passwd)
         TitelListVM = New TitelCollectionViewModel
         AlleProjektPosVM = New ProjektPositionCollectionViewModel(pblnMitAufmass, pKonfig.PositionsFarben, False)
         ' The third argument is False for the existing positions and True for the new ones, the
         ' only difference between the two collections at construction.
         NeueProjektPosVM = New ProjektPositionCollectionViewModel(pblnMitAufmass, pKonfig.PositionsFarben, True)
         ' Fills the list of the active tab, which is 0 (Leistungen) on a new instance, from the
         ' group loaded above.
         NeuEinlesen()
         ' The returned task is not awaited, so the constructor continues and returns while the
         ' project positions are still being read in the background.
         ProjektPositionenAktualisierenAsync(pstrPrjNr, pintVariante, pintLfdNr)

         ' Subscriptions are made last so no handler runs against child view models that do not
         ' yet exist.
         AddEventHandlers()

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub AddEventHandlers()

      ' Each handler is removed before it is added so that calling AddEventHandlers more than once
      ' never leaves a handler attached twice.
      RemoveHandler WLGruppeVM.PropertyChanged, AddressOf Evt_WLGruppeVM_PropertyChanged
      AddHandler WLGruppeVM.PropertyChanged, AddressOf Evt_WLGruppeVM_PropertyChanged
      RemoveHandler TitelListVM.PropertyChanged, AddressOf Evt_TitelListVM_PropertyChanged
      AddHandler TitelListVM.PropertyChanged, AddressOf Evt_TitelListVM_PropertyChanged

      ' Messenger registrations follow the same unregister-then-register pattern; each uses the
      ' sender's ViewModelId or ViewId as token, so only messages sent with that token reach the
      ' handler.
      Messenger.Default.Unregister(Of SaveMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_LeistungenReihenfolgeSpeichern)
      Messenger.Default.Register(Of SaveMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_LeistungenReihenfolgeSpeichern)
      Messenger.Default.Unregister(Of DeleteMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_LeistungenLoeschen)
      Messenger.Default.Register(Of DeleteMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_LeistungenLoeschen)
      Messenger.Default.Unregister(Of SaveMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ArtikelReihenfolgeSpeichern)
      Messenger.Default.Register(Of SaveMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ArtikelReihenfolgeSpeichern)
      Messenger.Default.Unregister(Of SaveMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_TitelReihenfolgeSpeichern)
      Messenger.Default.Register(Of SaveMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_TitelReihenfolgeSpeichern)

      Messenger.Default.Unregister(Of SelectionChangingMessage(Of WLGruppe))(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeAuswahl)
      Messenger.Default.Register(Of SelectionChangingMessage(Of WLGruppe))(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeAuswahl)
      Messenger.Default.Unregister(Of InsertMessage)(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeEinfuegen)
      Messenger.Default.Register(Of InsertMessage)(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeEinfuegen)
      Messenger.Default.Unregister(Of DeleteMessage)(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeLoeschen)
      Messenger.Default.Register(Of DeleteMessage)(Me, WLGruppeViewModel.ViewModelId, AddressOf Msg_VM_WLGruppeLoeschen)

      ' The three drag handlers are keyed by the views' ids and by the exact generic message type,
      ' so a drag of one kind of list reaches only its own handler.
      Messenger.Default.Unregister(Of DragStartedMessage(Of List(Of ArtikelViewModel)))(Me, ArtikelCollectionView.ViewId, AddressOf Msg_VM_DragStartedArtikel)
      Messenger.Default.Register(Of DragStartedMessage(Of List(Of ArtikelViewModel)))(Me, ArtikelCollectionView.ViewId, AddressOf Msg_VM_DragStartedArtikel)
      Messenger.Default.Unregister(Of DragStartedMessage(Of List(Of LeistungViewModel)))(Me, LeistungCollectionView.ViewId, AddressOf Msg_VM_DragStartedLeistung)
      Messenger.Default.Register(Of DragStartedMessage(Of List(Of LeistungViewModel)))(Me, LeistungCollectionView.ViewId, AddressOf Msg_VM_DragStartedLeistung)
      Messenger.Default.Unregister(Of DragStartedMessage(Of List(Of TitelViewModel)))(Me, TitelCollectionView.ViewId, AddressOf Msg_VM_DragStartedTitel)
      Messenger.Default.Register(Of DragStartedMessage(Of List(Of TitelViewModel)))(Me, TitelCollectionView.ViewId, AddressOf Msg_VM_DragStartedTitel)

      ' Saving a title text into the stored list is triggered by the title edit dialog, not by the
      ' title list.
      Messenger.Default.Unregister(Of SaveMessage)(Me, TitelEditViewModel.ViewModelId, AddressOf Msg_VM_TitelTextSpeichern)
      Messenger.Default.Register(Of SaveMessage)(Me, TitelEditViewModel.ViewModelId, AddressOf Msg_VM_TitelTextSpeichern)

   End Sub

   Private Sub Evt_WLGruppeVM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      'Wann tritt der Fall ein?:
      '   - nach einer Warengruppen-Auswahl
      '   - nach Einfügen / Speichern einer Warengruppe
      '   - .... irgendein PropertyChanged von Model

      Try
         ' An empty or null property name is the INotifyPropertyChanged signal that all properties
         ' changed, so it is treated like a change of Model and triggers a reload.
         If e.PropertyName = "Model" Or String.IsNullOrEmpty(e.PropertyName) Then
            Me.NeuEinlesen()

            ' On the title tab the preview index is put back to 0, the first tab.
            If Me.TabIndex = TabIndexTitel Then
               Me.TabIndexPreview = 0
            End If
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Evt_TitelListVM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      'Titel im Stamm bearbeiten

      Dim objTitelListVM As TitelCollectionViewModel
      Dim objTitelVM As TitelViewModel
      Dim objTitel As Titel

      Try
         objTitelListVM = TryCast(sender, TitelCollectionViewModel)
         ' Ignores notifications from any other TitelCollectionViewModel than the one currently
         ' stored in TitelListVM.
         If IsNothing(objTitelListVM) OrElse (Not objTitelListVM Is Me.TitelListVM) Then Return

         If e.PropertyName = "SelektierteTitel" Then
            ' The insert template is the empty first title row built by TitelAktualisieren;
            ' selecting it opens the edit dialog for a new free-text title.
            objTitelVM = Me.TitelListVM.SelektierteTitel.FirstOrDefault(Function(vm) vm.IsInsertTemplate)

            If Not IsNothing(objTitelVM) Then
               ' The template is deselected first so the same row can be selected again later, and
               ' its model is copied so the dialog never changes the template itself.
               objTitelVM.IsSelected = False
               objTitel = objTitelVM.Model.Copy
               Dim newTitelEditVM As New TitelEditViewModel(objTitel)

               ' Only when the dialog is confirmed is the edited title converted into a project
               ' position and inserted into NeueProjektPosVM at the current index of its drop
               ' target.
               If newTitelEditVM.Edit Then
                  Dim titelvmConv As New TitelViewModelToProjektPositionViewModelConverter
                  Dim projektposvm As ProjektPositionViewModel = titelvmConv.Convert(New TitelViewModel(newTitelEditVM.Model))
                  Dim lisProjektPosVM As New List(Of ProjektPositionViewModel)
                  lisProjektPosVM.Add(projektposvm)

                  Dim intIndex As Integer = Me.NeueProjektPosVM.ProjektPositionen.IndexOf(Me.NeueProjektPosVM.DropTarget)
                  Me.NeueProjektPosVM.ProjektPositionenVMsEinfuegen(lisProjektPosVM, intIndex)
               End If
            End If
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#Region "Messages"

   Private Sub Msg_VM_LeistungenReihenfolgeSpeichern(pMsg As SaveMessage)
      Dim lisLeistungen As List(Of Leistung)
      Dim strErrMsg As String

      Try
         ' This placeholder is always overwritten, because LeistungenReihenfolgeSpeichern sets the
         ' error text to empty as its first step.
         strErrMsg = "*SaveAsync*"
         ' On entry the message Tag carries the list in the new order; after saving, Tag is
         ' overwritten with the result text, so the sender reads text, not the list, once this
         ' returns.
         lisLeistungen = DirectCast(pMsg.Tag, List(Of Leistung))
         Me.LeistungenReihenfolgeSpeichern(lisLeistungen, strErrMsg)

         ' Success depends only on an empty error text; the repository errors are reported as
         ' text, not as exceptions.
         pMsg.Success = String.IsNullOrEmpty(strErrMsg)
         pMsg.Tag =
            If(pMsg.Success,
               String.Format("Die Reihenfolge der Leistung(en) wurde erfolgreich gespeichert"),
               String.Format("Fehler beim Speichern der Reihenfolge der Leistungen{0}{0}{1}", vbNewLine, strErrMsg))

         'Vorsicht: erst lisLeistung Verarbeitung und dann den Fehlerfall:
         If Not pMsg.Success Then pMsg.Cancel = True

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Msg_VM_ArtikelReihenfolgeSpeichern(pMsg As SaveMessage)
      Dim lisArtikel As List(Of Artikel)
      Dim strErrMsg As String

      Try
         ' Same in/out use of Tag as the Leistungen handler: list in, result text out, and Cancel
         ' set only on failure.
         strErrMsg = "*SaveAsync*"
         lisArtikel = DirectCast(pMsg.Tag, List(Of Artikel))
         Me.ArtikelReihenfolgeSpeichern(lisArtikel, strErrMsg)

         pMsg.Success = String.IsNullOrEmpty(strErrMsg)
         pMsg.Tag =
            If(pMsg.Success,
               String.Format("Die Reihenfolge der Artikel wurde erfolgreich gespeichert"),
               String.Format("Fehler beim Speichern der Reihenfolge der Artikel{0}{0}{1}", vbNewLine, strErrMsg))

         'Vorsicht: erst lisArtikel Verarbeitung und dann den Fehlerfall:
         If Not pMsg.Success Then pMsg.Cancel = True

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Msg_VM_TitelReihenfolgeSpeichern(pMsg As SaveMessage)
      Dim lisTitel As List(Of Titel)
      Dim strErrMsg As String

      Try
         ' Titles are stored in Konfig rather than a repository; the placeholder error text is
         ' again replaced by the callee before anything can fail.
         strErrMsg = "*SaveAsync*"
         lisTitel = DirectCast(pMsg.Tag, List(Of Titel))
         Me.TitelReihenfolgeSpeichern(lisTitel, strErrMsg)

         pMsg.Success = String.IsNullOrEmpty(strErrMsg)
         pMsg.Tag =
            If(pMsg.Success,
               String.Format("Die Reihenfolge der Titel wurde erfolgreich gespeichert"),
               String.Format("Fehler beim Speichern der Reihenfolge der Titel{0}{0}{1}", vbNewLine, strErrMsg))

         'Vorsicht: erst lisTitel Verarbeitung und dann den Fehlerfall:
         If Not pMsg.Success Then pMsg.Cancel = True

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Msg_VM_TitelTextSpeichern(pMsg As SaveMessage)
      Dim objTitelVM As TitelEditViewModel
      Dim strTitelBez As String, lisTitelFromStamm As List(Of String)

      Try
         ' The sender must be the TitelEditViewModel itself; the message is registered only for
         ' that view model's id.
         objTitelVM = DirectCast(pMsg.Sender, TitelEditViewModel)

         ' Three checks must pass before anything is stored: a non-blank text, no CR or LF
         ' anywhere, and no existing title with exactly the same text, compared case-sensitively.
         If String.IsNullOrWhiteSpace(objTitelVM.Model.Bezeichnung) Then
            DialogService.Instance.ShowMsg("Bitte geben Sie eine Titel-Bezeichnung im Feld 'Text' ein.", "im Stamm speichern",
                                           MsgButton.OK, MsgImage.Information)
            Return
         Else
            strTitelBez = objTitelVM.Model.Bezeichnung
            If strTitelBez.IndexOf(vbCr) >= 0 Or strTitelBez.IndexOf(vbLf) >= 0 Then
               DialogService.Instance.ShowMsg("Mehrzeilige Titel-Bezeichnungen können nicht im Stamm gespeichert werden." & vbNewLine &
                                              "Bitte entfernen Sie die Zeilenumbrüche.", "im Stamm speichern",
                                              MsgButton.OK, MsgImage.Warning)
               Return
            End If
            ' The comparison list is taken from the titles currently shown, including the empty
            ' template row; blank texts were already rejected above.
            lisTitelFromStamm = (From t As TitelViewModel In Me.TitelListVM.Titel
                                 Select t.Model.Bezeichnung).ToList
            If lisTitelFromStamm.Contains(strTitelBez) Then
               DialogService.Instance.ShowMsg("Im Stamm existiert bereits ein Titel mit der Bezeichnung '" & strTitelBez & "'.", "im Stamm speichern",
                                              MsgButton.OK, MsgImage.Warning)
               Return
            End If

            ' The new title is appended to the stored Konfig list and saved at once, then shown at
            ' the end of the list.
            Me.Konfig.TitelBez.Bezeichnungen.Add(strTitelBez)
            Me.Konfig.TitelBez.Save()
            objTitelVM.Model.Bezeichnung = strTitelBez
            ' ReihenfolgeNr is the count before adding, so with five titles shown the new one gets
            ' 5, its index after the add; a copy of the model is used so later edits in the dialog
            ' do not change the list entry.
            Me.TitelListVM.Titel.Add(New TitelViewModel(objTitelVM.Model.Copy) With {.ReihenfolgeNr = Me.TitelListVM.Titel.Count})
            DialogService.Instance.ShowMsg("Die Titel-Bezeichnung wurde im Stamm gespeichert.", "im Stamm speichern",
                                           MsgButton.OK, MsgImage.Information)
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#Region "Warengruppe"

   Private Sub Msg_VM_WLGruppeAuswahl(pMsg As SelectionChangingMessage(Of WLGruppe))
      Dim mwlGruppe As WLGruppe

      Try
         ' Only the first newly selected group is used; the reload goes to the list of the active
         ' tab, and the title tab reloads from Konfig regardless of the group.
         mwlGruppe = pMsg.NewItems.FirstOrDefault()
         'Leistungen, Artikel oder Titel neu einlesen:
         Select Case Me.TabIndex
            Case TabIndexLeistungen
               ' These loads are started without awaiting; each catches and shows its own errors.
               Me.LeistungenAktualisierenAsync(mwlGruppe, False)
            Case TabIndexArtikel
               Me.ArtikelAktualisierenAsync(mwlGruppe, False)
            Case TabIndexTitel
               Me.TitelAktualisieren(False)
         End Select

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Msg_VM_WLGruppeEinfuegen(pMsg As InsertMessage)
      Dim mWLGruppe As WLGruppe, mWLGruppe_Insert As WLGruppe
      Dim strErrMsg As String

      Try
         ' The group to insert arrives in Tag; the same object is updated with the counter
         ' afterwards, so the sender sees the new Zaehler on its instance.
         mWLGruppe = DirectCast(pMsg.Tag, WLGruppe)
         strErrMsg = ""
         ' Setting Cancel on failure tells the sender the insert did not take place.
         Me.WLGruppeRepo.Insert(mWLGruppe, strErrMsg)
         If Not String.IsNullOrEmpty(strErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Einfügen der Waren-/Leistungsgruppe in die Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Einfügen der Waren-/Leistungsgruppe in die Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)
            pMsg.Cancel = True
            Return
         Else
            'Ermittlung des neu vergebenen Zählers:
            mWLGruppe_Insert = Me.WLGruppeRepo.GetByGruppe(mWLGruppe.Gruppe, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
               DialogService.Instance.ShowMsg("Fehler beim Neu-Einlesen der Waren-/Leistungsgruppe nach dem Einfügen in die Datenbank", "Fehlermeldung",
                                              String.Concat("Fehler beim Neu-Einlesen der Waren-/Leistungsgruppe nach dem Einfügen in die Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                              MsgButton.OK, MsgImage.Error)

               pMsg.Cancel = True
               Return
            Else
               mWLGruppe.Zaehler = mWLGruppe_Insert.Zaehler
            End If
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Msg_VM_WLGruppeLoeschen(pMsg As DeleteMessage)
      Dim mWLGruppe As WLGruppe, intLstCnt As Integer, intArtCnt As Integer
      Dim strErrMsg As String, strChildErrMsg As String

      Try
         ' The group is only deleted if it has no subgroups, no Leistungen and no Artikel; both
         ' counts are read first, and either read failing cancels the delete.
         mWLGruppe = DirectCast(pMsg.Tag, WLGruppe)

         'Prüfen, ob die Warengruppe gelöscht werden kann
         strErrMsg = ""
         intLstCnt = Me.LeistRepo.GetCountByWarengruppe(mWLGruppe.Gruppe, strErrMsg)
         If Not String.IsNullOrEmpty(strErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Zählen der Leistungen in der Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Zählen der Leistungen in der Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)
            pMsg.Cancel = True
            Return
         End If
         intArtCnt = Me.ArtikelRepo.GetCountByWarengruppe(mWLGruppe.Gruppe, strErrMsg)
         If Not String.IsNullOrEmpty(strErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Zählen der Artikel in der Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Zählen der Artikel in der Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)
            pMsg.Cancel = True
            Return
         End If

         strChildErrMsg = ""
         ' Subgroups take precedence in the message; otherwise the wording follows the counts,
         ' e.g. 3 Leistungen and 0 Artikel gives "Leistungen", 2 and 4 gives "Leistungen und
         ' Artikel".
         If mWLGruppe.UnterWLGruppen.Count > 0 Then
            strChildErrMsg = "Untergruppen"
         Else
            If (intLstCnt > 0) And (intArtCnt > 0) Then
               strChildErrMsg = "Leistungen und Artikel"
            ElseIf intLstCnt > 0 Then
               strChildErrMsg = "Leistungen"
            ElseIf intArtCnt > 0 Then
               strChildErrMsg = "Artikel"
            End If
         End If

         If Not String.IsNullOrEmpty(strChildErrMsg) Then
            DialogService.Instance.ShowMsg(String.Concat("Die Gruppe kann nicht gelöscht werden, weil sie bereits ", strChildErrMsg, " enthält."), "Hinweis",
                                           MsgButton.OK, MsgImage.Information)
            ' Cancel tells the sender to keep the group, since nothing was deleted.
            pMsg.Cancel = True

         Else
            'Löschen der Warengruppe:
            strErrMsg = ""
            ' The database row is deleted by its Zaehler, the counter obtained when the group was
            ' inserted or read.
            Me.WLGruppeRepo.Delete(mWLGruppe.Zaehler, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
               DialogService.Instance.ShowMsg("Fehler beim Löschen der Waren-/Leistungsgruppe aus der Datenbank", "Fehlermeldung",
                                              String.Concat("Fehler beim Löschen der Waren-/Leistungsgruppe aus der Datenbank", vbNewLine, vbNewLine, strErrMsg), "Details",
                                              MsgButton.OK, MsgImage.Error)
               pMsg.Cancel = True
            End If
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#End Region   'Warengruppe

   Private Sub Msg_VM_DragStartedLeistung(pMsg As DragStartedMessage(Of List(Of LeistungViewModel)))
      Try
         ' Starting a drag from any source list clears the selection in both position lists before
         ' the drop.
         Me.AlleProjektPosVM.SetSelectedItem(Nothing)
         Me.NeueProjektPosVM.SetSelectedItem(Nothing)
      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try
   End Sub

   Private Sub Msg_VM_DragStartedArtikel(pMsg As DragStartedMessage(Of List(Of ArtikelViewModel)))
      Try
         Me.AlleProjektPosVM.SetSelectedItem(Nothing)
         Me.NeueProjektPosVM.SetSelectedItem(Nothing)
      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try
   End Sub

   Private Sub Msg_VM_DragStartedTitel(pMsg As DragStartedMessage(Of List(Of TitelViewModel)))
      Try
         Me.AlleProjektPosVM.SetSelectedItem(Nothing)
         Me.NeueProjektPosVM.SetSelectedItem(Nothing)
      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try
   End Sub

   Private Sub Msg_VM_LeistungenLoeschen(pMsg As DeleteMessage)
      Dim mLstLeistungen As List(Of Leistung)
      Dim strErrMsg As String, strTitle As String

      Try
         mLstLeistungen = DirectCast(pMsg.Tag, List(Of Leistung))
         ' Leistungen are deleted one at a time by RecordNr; on the first failure the loop stops
         ' and Cancel is set, while those deleted before that failure stay deleted.
         For Each lst In mLstLeistungen
            strErrMsg = ""
            Me.LeistRepo.Delete(lst.RecordNr, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
               strTitle = "Fehler beim Löschen der Leistungen aus der Datenbank"
               DialogService.Instance.ShowMsg(strTitle, "Fehlermeldung",
                                              String.Concat(strTitle, vbNewLine, vbNewLine, strErrMsg), "Details",
                                              MsgButton.OK, MsgImage.Error)
               pMsg.Cancel = True
               Return
            End If
         Next

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#End Region   'Messages

   ''' <summary>
   ''' Closes with a dialog result of False and leaves ProjektPosXMLText as it was.
   ''' </summary>
   Private Overloads Sub Cmd_Cancel()

      Try
         'Fenster ohne Speicherung schliessen:
         Me.CloseDlg(False)
      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub Cmd_Confirm(ByVal pbolCloseDlg As Boolean)

      Try
         ' die noch ausgewählten Einträge übernehmen, dann die neuen Positionen als XML-Text für den Aufrufer
         ' (App schreibt ihn nach XMLDateiPfad)
         Me.SelektierteEintraegeUebernehmen()
         ' The drop target row is excluded, and each remaining position is turned into a
         ' dictionary by PosDictFunc of AlleProjektPosVM before the XML text is built.
         _ProjektPosXMLText = ProjektAssistentXML.CreateXMLText(Me.NeueProjektPosVM.ProjektPositionen.Where(Function(vm) Not vm.IsDropTarget).Select(Me.AlleProjektPosVM.PosDictFunc).ToList)
         'Fenster selbst schliessen: Notwendig, solange kein dialogähnliches Fenster-Service vorhanden ist
         If pbolCloseDlg Then Me.CloseDlg(False)

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#Region "Aktualisierungen"

   'Leistungen, Artikel und Titel:
   '------------------------------
   Private Sub NeuEinlesen()

      Try
         If IsNothing(IsNothing(Me.WLGruppeVM)) Then Return
         ' Without a current group there is nothing to load, so the lists keep their contents.
         If IsNothing(Me.WLGruppeVM.Model) Then Return

         ' Only the active tab is reloaded; the other lists are refreshed later, when a group
         ' change or a reload happens while their tab is active.
         Select Case TabIndex
            Case TabIndexLeistungen
               Me.LeistungenAktualisierenAsync(Me.WLGruppeVM.Model, False)

            Case TabIndexArtikel
               Me.ArtikelAktualisierenAsync(Me.WLGruppeVM.Model, False)

            Case TabIndexTitel
               Me.TitelAktualisieren(False)
         End Select

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

#Region "Leistungen"

   Private Async Function LeistungenAktualisierenAsync(pWLGruppe As WLGruppe, pbolRestoreSelection As Boolean) As Task
      Dim lisLeistungIds As List(Of Integer)
      Dim lstCancellationTokenSource As System.Threading.CancellationTokenSource
      Dim mstrErrMsg As String = ""
      Dim lisLeistungen As List(Of Leistung)
      Dim strErrMsgAsynchValue As Common.Classes.Ref(Of String)

      Try
         ' A fresh token source is created for every load and handed to the list view model, which
         ' therefore holds the token of the latest load.
         lstCancellationTokenSource = New System.Threading.CancellationTokenSource()
         ' With restore requested the RecordNr values of the selected rows are taken before the
         ' reload, because the reload replaces the view models they belong to.
         If pbolRestoreSelection Then
            lisLeistungIds = (From l As LeistungViewModel In Me.LeistungenVM.SelektierteLeistungen
                              Select l.Model.RecordNr).ToList
         Else
            lisLeistungIds = Nothing
         End If

         With Me.LeistungenVM
            'Vorsicht: Könnte bei Schliessen des Dlgs noch aktiv sein!
            .CancellationTokenSource = lstCancellationTokenSource
            strErrMsgAsynchValue = New Common.Classes.Ref(Of String)()
            'Liste mit aktuellen Leistungen vom Repository holen:
            lisLeistungen = Await Me.LeistungenLadenAsync(pWLGruppe.Gruppe, Me.Konfig.ReihenfolgeBenutzerSpez, Me.BenutzerNr, strErrMsgAsynchValue, .CancellationTokenSource.Token)
            .LeistungenAktualisieren(lisLeistungen)
            If .Leistungen.Count > 0 Then
               ' The first row is selected first, then any remembered rows are selected by
               ' RecordNr, so after a restore the earlier selection is selected again.
               .SetSelectedItem(.Leistungen(0), True)
            End If
            If Not IsNothing(lisLeistungIds) AndAlso lisLeistungIds.Count > 0 Then
               .SelectByLINQ(Function(vm) lisLeistungIds.Contains(vm.Model.RecordNr))
            End If
         End With

         mstrErrMsg = strErrMsgAsynchValue.Value
         If Not String.IsNullOrEmpty(mstrErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Zugriff auf die Leistungen in der Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Zugriff auf die Leistungen in der Datenbank", vbNewLine, vbNewLine, mstrErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)
            ' On a load error the list is emptied so no rows from the previous group remain
            ' visible.
            Me.LeistungenVM.Leistungen.Clear()
         End If

         ' The token source is disposed after the load has finished, both on success and on a
         ' reported error.
         lstCancellationTokenSource.Dispose()

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Function

   Private Function LeistungenLadenAsync(pstrWarengruppe As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, pRefErrMsg As Common.Classes.Ref(Of String), pCancellationToken As CancellationToken) As Task(Of List(Of Leistung))

      ' Passing the token to Task.Run lets a cancellation before the start skip the delegate; the
      ' check inside covers a cancellation in between. A cancelled task makes the caller's Await
      ' throw, which lands in its Catch.
      Return Task(Of List(Of Leistung)).Run(
         Function()

            pCancellationToken.ThrowIfCancellationRequested()

            Return Me.LeistRepo.GetListByWarengruppe(pstrWarengruppe, pbolRhflgBenutzerSpez, pintBenutzerNr, pRefErrMsg.Value)

         End Function, pCancellationToken)

   End Function

   Private Sub LeistungenReihenfolgeSpeichern(plisLeistungen As List(Of Leistung), ByRef prefstrErrMsg As String)
      Dim objLstRhflg As LeistungReihenfolge
      Dim intIndex As Integer
      Dim objLeistung As Leistung
      Dim strErrMsg As String, strChildErrMsg As String

      Try
         prefstrErrMsg = ""
         ' The order number is the 1-based position in the given list, e.g. three Leistungen are
         ' numbered 1, 2 and 3.
         For intIndex = 0 To plisLeistungen.Count - 1
            objLeistung = plisLeistungen(intIndex)
            objLstRhflg = objLeistung.Reihenfolge
            'Reihenfolge nummerieren:
            objLstRhflg.ReihenfolgeNr = intIndex + 1
            'Leistung aktualisieren oder neu einfügen:
            If objLstRhflg.RecordNr = 0 Then
               'Neuen Leistung-Satz einfügen:
               'Leistung zuordnen:
               objLstRhflg.LeistNr = objLeistung.LeistNr
               'Zur Benutzer oder Default-Reihenfolge einfügen
               objLstRhflg.BenutzerNr = If(Konfig.ReihenfolgeBenutzerSpez, BenutzerNr, 0)
               strErrMsg = ""
               Me.LeistRhflgRepo.Insert(objLstRhflg, strErrMsg)
               If Not String.IsNullOrEmpty(strErrMsg) Then
                  ' The loop stops at the first failing insert or update; rows written before it
                  ' keep their new numbers.
                  prefstrErrMsg = strErrMsg : Return
               End If

            Else
               'Neu nummerierte Leistung speichern:
               strChildErrMsg = ""
               Me.LeistRhflgRepo.Update(objLstRhflg, strChildErrMsg)
               If Not String.IsNullOrEmpty(strChildErrMsg) Then
                  prefstrErrMsg = strChildErrMsg : Return
               End If
            End If
         Next

      Catch ex As Exception
         ' Exceptions are turned into error text as well, so callers only need to check the text.
         prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex)
      End Try

   End Sub

   ''' <summary>
   ''' The models are collected on the calling thread before the save moves to a worker thread; the
   ''' result is True only when the error text stays empty, otherwise the error is shown and False
   ''' returned.
   ''' </summary>
   Public Async Function LeistungenReihenfolgeSpeichernAsync() As Task(Of Boolean)
      Dim mblnReturn As Boolean
      Dim lisLeistung As List(Of Leistung)
      Dim strErrMsg As String

      mblnReturn = False
      lisLeistung = (From leist In Me.LeistungenVM.Leistungen
                     Select leist.Model).ToList
      strErrMsg = ""

      Await System.Threading.Tasks.Task.Run(Sub() Me.LeistungenReihenfolgeSpeichern(lisLeistung, strErrMsg))

      If String.IsNullOrEmpty(strErrMsg) Then
         mblnReturn = True

      Else
         Await Common.Classes.ErrorHelper.ShowErrAsync(strErrMsg)

      End If

      Return mblnReturn
   End Function

#End Region   'Leistungen

#Region "Artikel"

   Private Async Function ArtikelAktualisierenAsync(pWLGruppe As WLGruppe, pbolRestoreSelection As Boolean) As Task
      Dim mstrErrMsg As String
      Dim lisArtikel As List(Of Artikel)
      Dim lisArtikelIds As List(Of Integer)
      Dim lstCancellationTokenSource As System.Threading.CancellationTokenSource
      Dim strErrMsgAsynchValue As Common.Classes.Ref(Of String)

      Try
         ' Same load pattern as the Leistungen: a new token source per load, remembered RecordNr
         ' values, first row selected, then the earlier selection restored.
         lstCancellationTokenSource = New System.Threading.CancellationTokenSource()
         If pbolRestoreSelection Then
            lisArtikelIds = (From o As ArtikelViewModel In Me.ArtikelListVM.SelektierteArtikel
                             Select o.Model.RecordNr).ToList
         Else
            lisArtikelIds = Nothing
         End If

         With Me.ArtikelListVM
            .CancellationTokenSource = lstCancellationTokenSource
            strErrMsgAsynchValue = New Common.Classes.Ref(Of String)()
            ' The error text of the worker thread comes back through the Ref object and is checked
            ' only after the list has been refreshed.
            lisArtikel = Await Me.ArtikelLadenAsync(pWLGruppe.Gruppe, Me.Konfig.ReihenfolgeBenutzerSpez, Me.BenutzerNr, strErrMsgAsynchValue, .CancellationTokenSource.Token)
            .ArtikelAktualisieren(lisArtikel)

            If .Artikel.Count > 0 Then
               .SetSelectedItem(.Artikel(0), True)
            End If

            If Not IsNothing(lisArtikelIds) AndAlso lisArtikelIds.Count > 0 Then
               .SelectByLINQ(Function(vm) lisArtikelIds.Contains(vm.Model.RecordNr))
            End If
         End With

         mstrErrMsg = strErrMsgAsynchValue.Value
         If Not String.IsNullOrEmpty(mstrErrMsg) Then
            DialogService.Instance.ShowMsg("Fehler beim Zugriff auf die Artikel in der Datenbank", "Fehlermeldung",
                                           String.Concat("Fehler beim Zugriff auf die Artikel in der Datenbank", vbNewLine, vbNewLine, mstrErrMsg), "Details",
                                           MsgButton.OK, MsgImage.Error)

            ' A failed load empties the list rather than leaving the previous group's articles.
            Me.ArtikelListVM.Artikel.Clear()
         End If

         lstCancellationTokenSource.Dispose()

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Function

   Private Function ArtikelLadenAsync(pstrWarengruppe As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, pRefErrMsg As Common.Classes.Ref(Of String), pCancellationToken As CancellationToken) As Task(Of List(Of Artikel))

      ' Cancelled before or at the start, the task ends as cancelled and the awaiting caller
      ' handles the exception in its Catch.
      Return Task(Of List(Of Artikel)).Run(
         Function()

            pCancellationToken.ThrowIfCancellationRequested()

            Return Me.ArtikelRepo.GetListByWarengruppe(pstrWarengruppe, pbolRhflgBenutzerSpez, pintBenutzerNr, pRefErrMsg.Value)

         End Function, pCancellationToken)

   End Function

   Private Sub ArtikelReihenfolgeSpeichern(plisArtikel As List(Of Artikel), ByRef prefstrErrMsg As String)
      Dim objArtRhflg As ArtikelReihenfolge
      Dim intIndex As Integer
      Dim objArtikel As Artikel
      Dim strErrMsg As String, strChildErrMsg As String

      Try
         prefstrErrMsg = ""

         For intIndex = 0 To plisArtikel.Count - 1
            objArtikel = plisArtikel(intIndex)
            objArtRhflg = objArtikel.Reihenfolge
            ' Articles are numbered from 1 by list position, matching the Leistungen order save.
            objArtRhflg.ReihenfolgeNr = intIndex + 1

            ' Without an existing order row one is inserted, linked by ArtikelNr and owned by the
            ' user or by 0 depending on Konfig.ReihenfolgeBenutzerSpez; otherwise the row is
            ' updated.
            If objArtRhflg.RecordNr = 0 Then
               'Neuen Artikel-Satz einfügen:
               'Zuordnung:
               objArtRhflg.ArtikelNr = objArtikel.ArtikelNr
               'Zur Benutzer oder Default-Reihenfolge einfügen
               objArtRhflg.BenutzerNr = If(Konfig.ReihenfolgeBenutzerSpez, BenutzerNr, 0)
               strErrMsg = ""
               Me.ArtikelRhflgRepo.Insert(objArtRhflg, strErrMsg)
               If Not String.IsNullOrEmpty(strErrMsg) Then
                  prefstrErrMsg = strErrMsg : Return
               End If
            Else
               'Neu nummerierten Artikel speichern:
               strChildErrMsg = ""
               Me.ArtikelRhflgRepo.Update(objArtRhflg, strChildErrMsg)
               If Not String.IsNullOrEmpty(strChildErrMsg) Then
                  prefstrErrMsg = strChildErrMsg : Return
               End If
            End If
         Next

      Catch ex As Exception
         ' Any exception becomes error text so ArtikelReihenfolgeSpeichernAsync can show it.
         prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex)
      End Try

   End Sub

   Private Async Function ArtikelReihenfolgeSpeichernAsync() As Task(Of Boolean)
      Dim mblnReturn As Boolean
      Dim lisArtikel As List(Of Artikel)
      Dim strErrMsg As String

      mblnReturn = False
      ' The models are taken from the list in displayed order, which becomes the stored order.
      lisArtikel = (From avm In Me.ArtikelListVM.Artikel
                    Select avm.Model).ToList
      strErrMsg = ""

      Await System.Threading.Tasks.Task.Run(Sub() Me.ArtikelReihenfolgeSpeichern(lisArtikel, strErrMsg))

      If String.IsNullOrEmpty(strErrMsg) Then
         mblnReturn = True

      Else
         Await Common.Classes.ErrorHelper.ShowErrAsync(strErrMsg)

      End If

      Return mblnReturn
   End Function

#End Region   'Artikel

#Region "Titel"

   Private Sub TitelAktualisieren(pbolRestoreSelection As Boolean)
      Dim mlisTitelnummern As List(Of String),
          mlisTitel As List(Of Titel)

      Try
         If pbolRestoreSelection Then
            mlisTitelnummern = (From t As TitelViewModel In Me.TitelListVM.SelektierteTitel
                                Select t.Model.Bezeichnung).ToList
         Else
            mlisTitelnummern = Nothing
         End If

         ' Titles come from Konfig rather than the database, so the stored list is reloaded each
         ' time before it is shown.
         Me.Konfig.TitelBez.Load()
         mlisTitel = (From t As String In Me.Konfig.TitelBez.Bezeichnungen
                      Select New Titel With {.Bezeichnung = t}).ToList
         ' An empty title is put first as the insert template; selecting it lets the user type a
         ' new title.
         mlisTitel.Insert(0, New Titel With {.Bezeichnung = ""})
         ' Each title's Nr comes from its list position plus 1, e.g. stored titles A and B give
         ' the template "Titel 1", A "Titel 2" and B "Titel 3".
         mlisTitel.ForEach(Sub(t) t.Nr = "Titel " & (mlisTitel.IndexOf(t) + 1).ToString)
         Me.TitelListVM.TitelAktualisieren(mlisTitel)
         ' Marking the first row relies on the template having been inserted at index 0 above.
         Me.TitelListVM.Titel(0).IsInsertTemplate = True
         If Me.TitelListVM.Titel.Count > 0 Then
            Me.TitelListVM.SetSelectedItem(Me.TitelListVM.Titel(0), True)
         End If
         'Kann beim 1. Aufruf noch nicht konkretisiert sein ...:
         If Not IsNothing(mlisTitelnummern) AndAlso mlisTitelnummern.Count > 0 Then
            ' Titles have no record number, so an earlier selection is restored by matching the
            ' Bezeichnung text.
            Me.TitelListVM.SelectByLINQ(Function(vm) mlisTitelnummern.Contains(vm.Model.Bezeichnung))
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   Private Sub TitelReihenfolgeSpeichern(plisTitel As List(Of Titel), ByRef prefstrErrMsg As String)
      Dim intIndex As Integer

      prefstrErrMsg = ""

      Try
         ' The stored list is replaced as a whole: cleared, refilled in the given order, then
         ' saved, so the list order becomes the saved order.
         Me.Konfig.TitelBez.Bezeichnungen.Clear()
         For intIndex = 0 To plisTitel.Count - 1
            Me.Konfig.TitelBez.Bezeichnungen.Add(plisTitel(intIndex).Bezeichnung)
         Next
         Me.Konfig.TitelBez.Save()

      Catch ex As Exception
         prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex)
      End Try

   End Sub

   Private Async Function TitelReihenfolgeSpeichernAsync() As Task(Of Boolean)
      Dim mblnReturn As Boolean
      Dim lisTitel As List(Of Titel)
      Dim strErrMsg As String

      mblnReturn = False
      ' The insert template is left out so the empty entry is never written to the stored titles.
      lisTitel = (From t In Me.TitelListVM.Titel
                  Where Not t.IsInsertTemplate
                  Select t.Model).ToList
      strErrMsg = ""

      Await System.Threading.Tasks.Task.Run(Sub() Me.TitelReihenfolgeSpeichern(lisTitel, strErrMsg))

      If String.IsNullOrEmpty(strErrMsg) Then
         mblnReturn = True

      Else
         Await Common.Classes.ErrorHelper.ShowErrAsync(strErrMsg)

      End If

      Return mblnReturn
   End Function

#End Region   'Titel

#End Region   'Aktualisierungen

#Region "ProjektPositionen"

   Private Async Function ProjektPositionenAktualisierenAsync(pstrPrjNr As String, pintVariante As Integer, pintLfdNr As Integer) As Task
      Dim mstrErrMsg As String, strErrMsgAsynchValue As Common.Classes.Ref(Of String)
      Dim lisProjektPos As List(Of ProjektPosition)

      mstrErrMsg = ""
      strErrMsgAsynchValue = New Common.Classes.Ref(Of String)()
      ' Positions are read by project number and variant on a worker thread; the Ref object
      ' returns the error text, and on an error the collections are left unchanged.
      lisProjektPos = Await System.Threading.Tasks.Task(Of List(Of ProjektPosition)).Run(
         Function()
            Return Me.ProjektPosRepo.GetListByPrjNr(pstrPrjNr, pintVariante, strErrMsgAsynchValue.Value)
         End Function)
      mstrErrMsg = strErrMsgAsynchValue.Value
      If Not String.IsNullOrEmpty(mstrErrMsg) Then
         DialogService.Instance.ShowMsg("Fehler beim Zugriff auf die Projektpositionen in der Datenbank", "Fehlermeldung",
                                        String.Concat("Fehler beim Zugriff auf die Projektpositionen in der Datenbank", vbNewLine, vbNewLine, mstrErrMsg), "Details",
                                        MsgButton.OK, MsgImage.Error)
      Else
         With Me.AlleProjektPosVM
            ' The function given here turns a position into a dictionary of five properties
            ' (PosArt, Nr, Bez, SollMenge, IstMenge); the binding flags limit it to public
            ' instance properties declared on the anonymous type.
            Await .ProjektPositionenAktualisierenAsync(lisProjektPos, Function(vm As ProjektPositionViewModel) Common.VB.ExtensionMethods.ObjectExtensions.AsDictionary(
                                                                         New With {.PosArt = vm.Model.PosArt,
                                                                                   .Nr = vm.Model.Nr,
                                                                                   .Bez = vm.Model.Bezeichnung,
                                                                                   .SollMenge = vm.Model.SollMenge,
                                                                                   .IstMenge = vm.Model.IstMenge},
                                                                         BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public))
            If .ProjektPositionen.Count > 0 Then
               ' The last existing position is selected after loading.
               .SetSelectedItem(.ProjektPositionen(.ProjektPositionen.Count - 1))
            End If
         End With
         ' das Ziel für die gewählten Positionen (vor der Position LfdNr des Aufrufers)
         Me.NeueProjektPosVM.DropTargetEinfuegen(pintLfdNr)
      End If

   End Function

   ''' <summary>
   ''' Asks whether a changed order of the active tab's list should be kept; only a Yes answer
   ''' returns True, and an error returns False.
   ''' </summary>
   Public Function ReihenfolgeSpeichernBestaetigen() As Boolean
      Dim blnResult As Boolean = False

      Try
         ' The plural label of the active tab appears in both the question and the title, e.g.
         ' "Leistungen" on tab 0.
         Dim strMsg As String = String.Concat("Die Reihenfolge der ", Me.TabInhaltBez(Me.TabIndex, True), " wurde geändert." & vbNewLine)
         strMsg = strMsg & "Möchten Sie die neue Reihenfolge übernehmen?"

         Dim rtn As MsgResult = DialogService.Instance.ShowMsg(strMsg, String.Concat("Reihenfolge der ", Me.TabInhaltBez(Me.TabIndex, True)),
                                                               MsgButton.YesNo, MsgImage.Question)
         blnResult = rtn = MsgResult.Yes

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

      Return blnResult
   End Function

   Private Sub SelektierteEintraegeUebernehmen()

      Try
         ' The selections of the active tab are converted to positions; with nothing selected
         ' nothing is inserted.
         Dim lisSel As List(Of ProjektPositionViewModel) = Me.GetSelektierteEintraege
         If lisSel.Count > 0 Then
            ' The entries go in at the drop target's current index; True is passed as the third
            ' argument to ProjektPositionenVMsEinfuegen.
            Dim intIndex As Integer = Me.NeueProjektPosVM.ProjektPositionen.IndexOf(Me.NeueProjektPosVM.DropTarget)
            Me.NeueProjektPosVM.ProjektPositionenVMsEinfuegen(lisSel, intIndex, True)
         End If

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
      End Try

   End Sub

   ''' <summary>
   ''' Each tab has its own converter into ProjektPositionViewModel, and the selection order of the
   ''' source list is kept.
   ''' </summary>
   Public Function GetSelektierteEintraege() As List(Of ProjektPositionViewModel)
      Dim lisSel As List(Of ProjektPositionViewModel)

      Try
         lisSel = New List(Of ProjektPositionViewModel)
         Select Case Me.TabIndex
            Case TabIndexLeistungen
               Dim converter As New LeistungViewModelToProjektPositionViewModelConverter
               Me.LeistungenVM.SelektierteLeistungen.ForEach(Sub(vm) lisSel.Add(converter.Convert(vm)))
            Case TabIndexArtikel
               Dim converter As New ArtikelViewModelToProjektPositionViewModelConverter
               Me.ArtikelListVM.SelektierteArtikel.ForEach(Sub(vm) lisSel.Add(converter.Convert(vm)))
            Case TabIndexTitel
               Dim converter As New TitelViewModelToProjektPositionViewModelConverter
               Me.TitelListVM.SelektierteTitel.ForEach(Sub(vm) lisSel.Add(converter.Convert(vm)))
         End Select

      Catch ex As Exception
         DialogService.Instance.ShowErr(ex)
         ' On an error an empty list is returned, so callers such as
         ' SelektierteEintraegeUebernehmen then insert nothing.
         lisSel = New List(Of ProjektPositionViewModel)
      End Try

      Return lisSel
   End Function

#End Region   'ProjektPositionen

End Class
End Namespace
