' Modal search-and-pick window that shows items through a find-list view model and returns the
' items the user accepted. The Shared ShowFindList overloads either build a
' FindListUserControlViewModel from raw items and field descriptions or take a ready view model.
' They then set size, parent handle and info text, block in ShowDialog and read the result. The
' _Cancel flag starts True and is cleared only by ApplySelection, which both the accept command
' and the view model's SelectionRequested event reach; closing any other way leaves it True and
' the caller gets an empty list. Errors are reported through CdMsgBox and also yield an empty
' list.
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Namespace Common.VB.Dialogs
  Partial Public Class FindList
    Inherits ModalInteropWindow
    Implements IViewStateManagerClient

#Region "Constructors"

    Public Sub New()
      InitializeComponent()
    End Sub

#End Region

#Region "Fields"

    ''' <summary>
    ''' Runs Cmd_Abbrechen, which closes the window without clearing _Cancel.
    ''' </summary>
    Private _AbbrechenCommand As New Telerik.Windows.Controls.DelegateCommand(AddressOf Cmd_Abbrechen)
    ''' <summary>
    ''' Any close that does not pass through ApplySelection leaves this True and so counts as
    ''' cancel.
    ''' </summary>
    Private _Cancel As Boolean = True
    ''' <summary>
    ''' Created lazily on the first access to the IViewStateManagerClient.VSM property.
    ''' </summary>
    Private _VSM As ViewStateManager
    Private _ÜbernehmenCommand As New Telerik.Windows.Controls.DelegateCommand(AddressOf Cmd_Übernehmen)

#End Region

#Region "Properties"

    Public ReadOnly Property AbbrechenCommand As Telerik.Windows.Controls.DelegateCommand
      Get
        Return _AbbrechenCommand
      End Get
    End Property

    ''' <summary>
    ''' Publicly writable; SelectedItems, Evt_VM_SelectionRequested and ShowFindList all read it, so
    ''' setting it from outside changes what they report.
    ''' </summary>
    Public Property Cancel As Boolean
      Get
        Return _Cancel
      End Get
      Set(value As Boolean)
        _Cancel = value
      End Set
    End Property

    ''' <summary>
    ''' Selektierte Items, Liste ist leer, wenn Fenster geschlossen 
    ''' wurde ohne eine gültige Auswahl zu übernehmen
    ''' </summary>
    Public ReadOnly Property SelectedItems As List(Of Object)
      Get
        If _Cancel Then
          Return New List(Of Object)
        Else
          ' ToList copies the view model's selection, so later changes to the view model's
          ' collection do not alter the returned list.
          Return VM.SelectedItems.ToList()
        End If
      End Get
    End Property

    Public Property VM As UserControls.FindListUserControl.IFindListViewModel
      Get
        ' The view model lives in DataContext; a DataContext of any other type makes VM return
        ' Nothing.
        Return TryCast(DataContext, UserControls.FindListUserControl.IFindListViewModel)
      End Get
      Set(value As UserControls.FindListUserControl.IFindListViewModel)
        ' Order matters: the handler is removed while VM still returns the old model, before
        ' DataContext is replaced; otherwise the old model would keep calling into this window.
        ' Assigning the same model removes and re-adds the handler, so it stays attached only
        ' once.
        If Not IsNothing(VM) Then RemoveHandler VM.SelectionRequested, AddressOf Evt_VM_SelectionRequested
        DataContext = value
        If Not IsNothing(VM) Then AddHandler VM.SelectionRequested, AddressOf Evt_VM_SelectionRequested
      End Set
    End Property

    Private ReadOnly Property IViewStateManagerClient_VSM As ViewStateManager Implements IViewStateManagerClient.VSM
      Get
        ' Built once. VM must already be set, because VM.StorageKey is read here and throws on
        ' Nothing. Without a storage key no WindowViewState is added and the manager stays empty.
        If IsNothing(_VSM) Then
          _VSM = New ViewStateManager
          If Not String.IsNullOrEmpty(VM.StorageKey) Then
            With _VSM.ViewStates
              .Add(New WindowViewState(VM.StorageKey, VM.Settings))
            End With
          End If
        End If
        Return _VSM
      End Get
    End Property

    Public ReadOnly Property ÜbernehmenCommand As Telerik.Windows.Controls.DelegateCommand
      Get
        Return _ÜbernehmenCommand
      End Get
    End Property

#End Region

#Region "Command Methods"

    Private Sub Cmd_Abbrechen(pObj As Object)
      Try

        ' Closes with _Cancel untouched, so the caller receives an empty list.
        Me.Close()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Cmd_Übernehmen(pObj As Object)
      Try
        ' With nothing selected ApplySelection only shows a hint, and the window stays open.
        ApplySelection()
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#End Region

#Region "Event Methods"

    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
      Try
        ' Touch deaktivieren
        Telerik.Windows.Input.Touch.TouchManager.IsTouchEnabled = False

      Catch
      End Try
    End Sub

    Private Sub Evt_VM_SelectionRequested(sender As Object, e As System.ComponentModel.CancelEventArgs)
      Try
        ' ApplySelection closes the window when something is selected; e.Cancel then carries the
        ' flag back to the view model: False after a successful apply, True when nothing was
        ' selected, unless Cancel was changed from outside.
        ApplySelection()
        e.Cancel = Cancel
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#End Region

#Region "Methods"

    Private Sub ApplySelection()
      ' Empty selection: a hint box is shown and _Cancel keeps its value.
      If VM.SelectedItems.Count = 0 Then
        MessageBox.Show("Bitte wählen Sie einen Eintrag aus.", "Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
      Else
        ' Cleared before Close so that handlers running during closing, and the caller after
        ' ShowDialog, already see an accepted result.
        _Cancel = False
        Me.Close()
      End If
    End Sub

#End Region

#Region "Shared Methods"

    Public Shared Function ShowFindList(plisItemsSource As List(Of Object),
                                        plisFieldInfos As List(Of UserControls.FindListUserControl.FieldInfo),
                                        pstrTitle As String,
                                        penuSelectionMode As SelectionMode,
                                        pbolDisplayGrouping As Boolean,
                                        pstrSuchbegriff As String,
                                        Optional pstrInfotext As String = "",
                                        Optional pintWidth As Integer = 0,
                                        Optional pintHeight As Integer = 0,
                                        Optional pbolSynchronizeParentWindowState As Boolean = False,
                                        Optional pbolDisplayHighlighting As Boolean = False,
                                        Optional pstrStorageKey As String = "",
                                        Optional pSettings As ISettings = Nothing,
                                        Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      ' Passes 0 as the parent handle; ModalInteropWindow attaches to a parent only for non-zero
      ' handles, so the dialog opens without an owner.
      Return ShowFindList(0,
                          plisItemsSource,
                          plisFieldInfos,
                          pstrTitle,
                          penuSelectionMode,
                          pbolDisplayGrouping,
                          pstrSuchbegriff,
                          pstrInfotext,
                          pintWidth,
                          pintHeight,
                          pbolSynchronizeParentWindowState,
                          pbolDisplayHighlighting,
                          pstrStorageKey,
                          pSettings,
                          pbolShowWindowIcon)
    End Function

    ''' <summary>
    ''' Zeigt das Fenster modal an.
    ''' </summary>
    ''' <param name="pDataContext">DataContext des Fensters.</param>
    ''' <param name="pstrInfotext">Optional. Infotext im Kopfbereich des Fensters.</param>
    ''' <param name="pintWidth">Optional. Breite des Fensters. Wird ohne Angabe auf 1024 gesetzt.</param>
    ''' <param name="pintHeight">Optional. Höhe des Fensters. Wird ohne Angabe auf 600 gesetzt.</param>
    ''' <param name="pbolSynchronizeParentWindowState">Optional. Legt fest ob Größenänderungen am Fenster auch auf das Eltern-Fenster angewendet werden sollen.</param>
    ''' <param name="pbolShowWindowIcon">Optional. Legt fest ob das Suchsymbol angezeigt wird.</param>
    Public Shared Function ShowFindList(pDataContext As UserControls.FindListUserControl.IFindListViewModel,
                                        Optional pstrInfotext As String = "",
                                        Optional pintWidth As Integer = 0,
                                        Optional pintHeight As Integer = 0,
                                        Optional pbolSynchronizeParentWindowState As Boolean = False,
                                        Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      ' Parent handle 0, so no owner window is set.
      Return FindList.ShowFindList(0,
                                   pDataContext,
                                   pstrInfotext,
                                   pintWidth,
                                   pintHeight,
                                   pbolSynchronizeParentWindowState,
                                   pbolShowWindowIcon)
    End Function

    ''' <summary>
    ''' Zeigt das Fenster modal an.
    ''' </summary>
    ''' <param name="pintHwndParent">Window-Handle Eltern-Fenster.</param>
    ''' <param name="pDataContext">DataContext des Fensters.</param>
    ''' <param name="pstrInfotext">Optional. Infotext im Kopfbereich des Fensters.</param>
    ''' <param name="pintWidth">Optional. Breite des Fensters. Wird ohne Angabe auf 1024 gesetzt.</param>
    ''' <param name="pintHeight">Optional. Höhe des Fensters. Wird ohne Angabe auf 600 gesetzt.</param>
    ''' <param name="pbolSynchronizeParentWindowState">Optional. Legt fest ob Größenänderungen am Fenster auch auf das Eltern-Fenster angewendet werden sollen.</param>
    ''' <param name="pbolShowWindowIcon">Optional. Legt fest ob das Suchsymbol angezeigt wird.</param>
    Public Shared Function ShowFindList(pintHwndParent As Integer,
                                        pDataContext As UserControls.FindListUserControl.IFindListViewModel,
                                        Optional pstrInfotext As String = "",
                                        Optional pintWidth As Integer = 0,
                                        Optional pintHeight As Integer = 0,
                                        Optional pbolSynchronizeParentWindowState As Boolean = False,
                                        Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Dim objDialog As FindList

      Try
        objDialog = New FindList
        With objDialog
          ' VM is assigned first so the SelectionRequested handler is attached before the window
          ' is shown.
          .VM = pDataContext
          .HwndParent = pintHwndParent
          .SynchronizeParentWindowState = pbolSynchronizeParentWindowState
          ' Values of zero or below fall back to defaults. Example: pintWidth 0 and pintHeight 450
          ' give a 1024 by 450 window.
          .Height = If(pintHeight > 0, pintHeight, 600)
          .Width = If(pintWidth > 0, pintWidth, 1024)
          ' Empty or Nothing info text collapses the panel and clears the text block.
          .stpInfotext.Visibility = If(Not String.IsNullOrEmpty(pstrInfotext), Visibility.Visible, Visibility.Collapsed)
          .txbInfotext.Text = If(Not String.IsNullOrEmpty(pstrInfotext), pstrInfotext, "")
        End With
        If pbolShowWindowIcon Then
          ' The pack URI names the assembly running this code, so search_16.png must be a resource
          ' of that assembly; when no name is available the window keeps its default icon.
          Dim objAsm As Assembly = System.Reflection.Assembly.GetExecutingAssembly
          Dim strAsmName As String = If(Not IsNothing(objAsm), objAsm.GetName().Name, "")
          If Not String.IsNullOrEmpty(strAsmName) Then
            objDialog.Icon = New System.Windows.Media.Imaging.BitmapImage(New Uri(String.Format("pack://application:,,,/{0};component/common/dialogs/findlist/graphics/search_16.png", strAsmName)))
          End If
        End If
        ' Blocks until the window closes; _Cancel then tells an accepted selection from an abort.
        objDialog.ShowDialog()

        If objDialog.Cancel Then
          Return New List(Of Object)
        Else
          ' SelectedItems returns a copy of the view model's selection.
          Return objDialog.SelectedItems
        End If

      Catch ex As Exception
        ' Errors are shown to the user and yield an empty list, the same result as a cancel, so
        ' callers cannot tell the two apart.
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Return New List(Of Object)
      End Try
    End Function

    Public Shared Function ShowFindList(pintHwndParent As Integer,
                                        plisItemsSource As List(Of Object),
                                        plisFieldInfos As List(Of UserControls.FindListUserControl.FieldInfo),
                                        pstrTitle As String,
                                        penuSelectionMode As SelectionMode,
                                        pbolDisplayGrouping As Boolean,
                                        pstrSuchbegriff As String,
                                        Optional pstrInfotext As String = "",
                                        Optional pintWidth As Integer = 0,
                                        Optional pintHeight As Integer = 0,
                                        Optional pbolSynchronizeParentWindowState As Boolean = False,
                                        Optional pbolDisplayHighlighting As Boolean = False,
                                        Optional pstrStorageKey As String = "",
                                        Optional pSettings As ISettings = Nothing,
                                        Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Dim objVM As UserControls.FindListUserControl.FindListUserControlViewModel

      Try
        ' Settings and storage key are handed to the constructor; loading them is left to the
        ' explicit LoadSettings call below.
        objVM = New UserControls.FindListUserControl.FindListUserControlViewModel(pSettings, pstrStorageKey)
        With objVM
          .FieldInfos = plisFieldInfos
          .Items = plisItemsSource
          .SelectionMode = penuSelectionMode
          .DisplayGrouping = pbolDisplayGrouping
          ' An empty or Nothing search term is passed on as Nothing rather than as an empty
          ' string.
          .SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff)
          ' Search-as-you-type is always on and displayed; DisplayHighlighting is always True,
          ' while HighlightingEnabled follows pbolDisplayHighlighting.
          .SearchAsYouType = True
          .DisplaySearchAsYouType = True
          .HighlightingEnabled = pbolDisplayHighlighting
          .DisplayHighlighting = True
          .Title = pstrTitle
        End With
        ' Runs only with a storage key and after every assignment above, so none of those
        ' assignments overwrite what LoadSettings sets.
        If Not String.IsNullOrEmpty(objVM.StorageKey) Then objVM.LoadSettings()

        ' Display and result handling are delegated to the view-model overload, which has its own
        ' error handling.
        Return ShowFindList(pintHwndParent,
                            objVM,
                            pstrInfotext,
                            pintWidth,
                            pintHeight,
                            pbolSynchronizeParentWindowState,
                            pbolShowWindowIcon)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Return New List(Of Object)
      End Try
    End Function

#End Region

  End Class
End Namespace
