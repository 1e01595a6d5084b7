' Dialog state for a list of tender positions, each holding images, with commands to move, delete
' and add title positions and to accept or cancel. The view model never touches the window:
' closing, message boxes, focus, text selection and errors are all sent out as events for the view
' to carry out. Positions should enter through PosHinzu and leave through PosEntf, since those
' methods attach and detach the image handler that caps selected images per position. Any change
' to the collection re-announces the computed PositionenListeLeer flag.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Callbacks
Imports Common.VB.Interfaces
Imports Telerik.Windows.Controls
Imports ViewModels

Namespace ViewModels
Public Class MainWindowViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' This limit is used twice: for the initial preselection in PosHinzu and as the cap enforced
    ''' when the user selects an image.
    ''' </summary>
    Public Const BilderMaxSelLimit = 2
    
    ''' <summary>
    ''' These events are how the view model reaches the view; the view must subscribe to them or the
    ''' matching actions silently do nothing.
    ''' </summary>
    Public Event CloseDialog As EventHandler(Of CloseDialogEventArgs)
    Public Event HandleException As EventHandler(Of HandleExceptionEventArgs)
    Public Event SelectAll As EventHandler(Of SelectAllEventArgs)
    Public Event SetFocus As EventHandler(Of SetFocusEventArgs)
    Public Event ShowMsgBox As EventHandler(Of ShowMsgBoxEventArgs)
    
    Public ReadOnly Property AppSettings As DataClasses.AppSettings
    Public ReadOnly Property ComputerSettings As ISettings
    Public ReadOnly Property UserSettings As ISettings
    
    Public Property AktuellePosition As AusschreibenPositionViewModel
        Set(value As AusschreibenPositionViewModel)
            ' Unlike the other setters, this one raises PropertyChanged even when the same
            ' position is assigned again.
            _AktuellePosition = value
            RaisePropertyChanged("AktuellePosition")
        End Set
        Get
            Return _AktuellePosition
        End Get
    End Property
    Private _AktuellePosition As AusschreibenPositionViewModel
    
    Public Property DownloadLäuft As Boolean
        Set(value As Boolean)
            If value = _DownloadLäuft Then Return
            
            _DownloadLäuft = value
            RaisePropertyChanged("DownloadLäuft")
        End Set
        Get
            Return _DownloadLäuft
        End Get
    End Property
    Private _DownloadLäuft As Boolean
            
    Public ReadOnly Property LogBereichEinAusblendenCommand As ICommand = New DelegateCommand(AddressOf Cmd_LogBereichEinAusblenden)
    Private Sub Cmd_LogBereichEinAusblenden(pObj As Object)
        LogBereichSichtbar = Not LogBereichSichtbar
    End Sub
   
    Public Property LogBereichSichtbar As Boolean
        Set(value As Boolean)
            If value = _LogBereichSichtbar Then Return
            _LogBereichSichtbar = value
            RaisePropertyChanged("LogBereichSichtbar")
        End Set
        Get
            Return _LogBereichSichtbar
        End Get
    End Property
    Private _LogBereichSichtbar As Boolean
    
    Public ReadOnly Property PosAbCommand As ICommand = New DelegateCommand(AddressOf Cmd_PosAb)
    Private Sub Cmd_PosAb(pObj As Object)
        Try
            PosAufAbBewegen(pbolAuf:=False)
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    Public ReadOnly Property PosAufCommand As ICommand = New DelegateCommand(AddressOf Cmd_PosAuf)
    Private Sub Cmd_PosAuf(pObj As Object)
        Try
            PosAufAbBewegen(pbolAuf:=True)
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    Public ReadOnly Property PosEntfCommand As ICommand = New DelegateCommand(AddressOf Cmd_PosEntf)
    Private Sub Cmd_PosEntf(pObj As Object)
        Try
            ' IndexOf gives -1 when nothing is selected or the selection is not in the list, and
            ' then nothing is deleted.
            Dim lintIndex As Integer = Me.Positionen.IndexOf(Me.AktuellePosition)
            If lintIndex >= 0 Then
                Me.PosEntf(lintIndex)
                
                'VM in liste selektieren
                Dim lintIndSel As Integer = Math.Min(Me.Positionen.Count - 1, lintIndex)
                If lintIndSel >=0 Then
                    Me.AktuellePosition = Me.Positionen(lintIndSel)
                End If
            End If
            
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    Public ReadOnly Property Positionen As ObservableCollection(Of AusschreibenPositionViewModel)
    
    Public ReadOnly Property PositionenListeLeer As Boolean
        Get
            ' The value is computed on each read, so views only learn of changes through the
            ' CollectionChanged handler.
            Return Me._Positionen.Count = 0
        End Get
    End Property
    
    Public ReadOnly Property SchließenCommand As ICommand = New DelegateCommand(AddressOf Cmd_Schließen)
    Private Sub Cmd_Schließen(pObj As Object)
        ' False makes the startup code exit with 0 without writing any XML.
        RaiseEvent CloseDialog(Me, New CloseDialogEventArgs(False))
    End Sub
    
    ''' <summary>
    ''' Whether title positions may be added comes from the command line through
    ''' TitelPosHinzuCommandCanExcecute.
    ''' </summary>
    Public ReadOnly Property TitelPosHinzuCommand As ICommand = New DelegateCommand(AddressOf Cmd_TitelPosHinzu, Function() Me.TitelPosHinzuCommandCanExcecute)
    Private Sub Cmd_TitelPosHinzu(pObj As Object)
        Try
            ' New titles are numbered from the count of existing "T" positions, e.g. two titles
            ' present gives "Titel 3". Deleting a title can therefore produce a repeated number.
            Dim lintAnz As Integer = Me.Positionen.Where(Function(pos) pos.PosArt = "T").Count
            Dim lTitelPos As AusschreibenPositionViewModel = New AusschreibenPositionViewModel("T") With {.ArtikelNr = $"Titel {lintAnz + 1}",
                                                                                                          .Kurztext = "keine Titelbezeichnungen erfasst"}
            ' The title is inserted at the current position's index, i.e. above it. With no
            ' selection the index -1 is raised to 0, so the title goes to the top.
            Dim lintIndex As Integer = Math.Max(Me.Positionen.IndexOf(Me.AktuellePosition), 0)
            Me.PosHinzu(lTitelPos, lintIndex)
            
            'event zum selektieren des Kurztext-Inhalts
            RaiseEvent SelectAll(Me, New SelectAllEventArgs("txtKurztext"))
            
            'event zum setzen des focus 
            RaiseEvent SetFocus(Me, New SetFocusEventArgs("txtKurztext"))
            
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    Public Property TitelPosHinzuCommandCanExcecute As Boolean
        Set(value As Boolean)
            If value = _TitelPosHinzuCommandCanExcecute Then Return
            _TitelPosHinzuCommandCanExcecute = value
            RaisePropertyChanged("TitelPosHinzuCommandCanExcecute")
        End Set
        Get
            Return _TitelPosHinzuCommandCanExcecute
        End Get
    End Property
    Private _TitelPosHinzuCommandCanExcecute As Boolean
    
    Public ReadOnly Property ÜbernehmenCommand As ICommand = New DelegateCommand(AddressOf Cmd_Übernehmen)
    Private Sub Cmd_Übernehmen(pObj As Object)
        ' True makes the startup code write Positionen to the XML file and exit with its count.
        RaiseEvent CloseDialog(Me, New CloseDialogEventArgs(True))
    End Sub
    
    Private Sub Evt_BildVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim lVM As AusschreibenPositionViewModel
            Dim lBildVM As AusschreibenBildViewModel = CType(sender, AusschreibenBildViewModel)
    
            ' Only selecting an image is checked; deselecting is never restricted.
            Select Case e.PropertyName
                Case "IstSelektiert"
                    'max 2 Bilder selektierbar einschränken
                    If lBildVM.IstSelektiert = True Then
                        ' First throws if the image belongs to no position; the Catch below
                        ' reports that.
                        lVM = Me.Positionen.First(Function(p) p.Bilder.Contains(lBildVM))
                        ' The count already includes the image just selected, so a third selection
                        ' gives 3 > 2 and is undone. Resetting IstSelektiert re-enters this
                        ' handler, but with False the check is skipped, so there is no loop.
                        If lVM.Bilder.Where(Function(b) b.IstSelektiert).Count > BilderMaxSelLimit Then
                            
                            'Hinweis ausschreiben
                            RaiseEvent ShowMsgBox(Me, New ShowMsgBoxEventArgs($"Sie können max. {BilderMaxSelLimit} Bilder übernehmen.",
                                                                                      "Ausschreiben.de - Hinweis",
                                                                                      MessageBoxButton.OK,
                                                                                      MessageBoxImage.Information))
                            'zurücksetzen
                            lBildVM.IstSelektiert = False
                        End If
                    End If
            End Select
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    Private Sub Evt_Positionen_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' The flag has no setter, so it must be announced on every add, remove or move.
        OnPropertyChanged("PositionenListeLeer")
    End Sub
    
    Public Sub New(pAppSettings As DataClasses.AppSettings, pUserSettings As ISettings, pComputerSettings As ISettings)
        _AppSettings = pAppSettings
        _UserSettings = pUserSettings
        _ComputerSettings = pComputerSettings
        
        ' The handler is attached before any item exists, so the first PosHinzu already updates
        ' the empty-list flag.
        _Positionen = New ObservableCollection(Of AusschreibenPositionViewModel)
        AddHandler _Positionen.CollectionChanged, AddressOf Evt_Positionen_CollectionChanged
    End Sub
    
    ''' <summary>
    ''' The move is done as remove-then-insert, e.g. up from index 2 removes it and reinserts it at
    ''' 1; at the first or last place nothing happens. This raises two CollectionChanged events, and
    ''' the moved item is assigned as current again afterwards.
    ''' </summary>
    Private Sub PosAufAbBewegen(pbolAuf As Boolean)
        Dim lintIndexAkt As Integer = Me.Positionen.IndexOf(Me.AktuellePosition)
        If lintIndexAkt < 0 Then Exit Sub
        
        Dim lintIndexTarget As Integer = If(pbolAuf, lintIndexAkt - 1, lintIndexAkt + 1)
        If lintIndexTarget < 0 Or lintIndexTarget >= Me.Positionen.Count Then Exit Sub
        
        Dim lVMCurr As AusschreibenPositionViewModel = Me.AktuellePosition
        Me.Positionen.RemoveAt(lintIndexAkt)
        Me.Positionen.Insert(lintIndexTarget, lVMCurr)
        Me.AktuellePosition = lVMCurr
    End Sub
    
    Public Sub PosEntf(pintIndex As Integer)
        Try
            ' An index out of range throws here and is reported through HandleException; the list
            ' stays unchanged.
            Dim lPosVM As AusschreibenPositionViewModel = Me.Positionen(pintIndex)
            
            'event deregistrieren
            For Each lVM In lPosVM.Bilder
                ' Detaching matters because each subscription keeps this view model referenced
                ' from the image and would keep enforcing the limit on removed images.
                RemoveHandler lVM.PropertyChanged, AddressOf Me.Evt_BildVM_PropertyChanged
            Next
            
            'Pos entfernen
            Me.Positionen.Remove(lPosVM)
            
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub
    
    ''' <summary>
    ''' A negative index appends; any other index inserts before the item currently there.
    ''' </summary>
    Public Sub PosHinzu(pPosVM As AusschreibenPositionViewModel, Optional pintIndex As Integer = -1)
        Try
            If pintIndex < 0 Then
                Me.Positionen.Add(pPosVM)
            Else
                Me.Positionen.Insert(pintIndex, pPosVM)
            End If
            
            'max. bilder selektieren
            For lintI As Integer = 0 To pPosVM.Bilder.Count - 1
                Dim lbilVM As AusschreibenBildViewModel = pPosVM.Bilder(lintI)
                ' The first BilderMaxSelLimit images are preselected and the rest cleared, e.g.
                ' four images gives True, True, False, False. This runs before the handler is
                ' attached, so these assignments skip the limit check.
                lbilVM.IstSelektiert = lintI < BilderMaxSelLimit
                
                'event registrieren
                AddHandler lbilVM.PropertyChanged, AddressOf Me.Evt_BildVM_PropertyChanged
            Next
            
            'Position selektieren
            AktuellePosition = pPosVM
        Catch ex As Exception
            RaiseEvent HandleException(Me, New HandleExceptionEventArgs(ex))
        End Try
    End Sub

End Class
End Namespace
