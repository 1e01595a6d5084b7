' Hosts a find list in a modal window whose DataContext is an IFindListViewModel, and returns what
' the user picked. The ShowFindList overloads all end in the overload that takes a parent handle
' and a view model; the ones that take raw items first build a FindListUserControlViewModel. The
' dialog closes with a result either through the OK button or through the view model's
' SelectionRequested event, and both go through ApplySelection. The _Cancel flag starts True and
' is cleared only there, so closing the window in any other way yields an empty list.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Imports Common.UserControls.FindListUserControl
Imports Common.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Input.Touch
Imports System.ComponentModel

Imports Common.Classes.ViewStateManager


Namespace Common.Dialogs

  ''' <summary>
  ''' A modal dialog window to display a find list.
  ''' </summary>
  Public Class FindList
    Inherits ModalInteropWindow
    Implements IViewStateManagerClient

#Region " Member properties "

    ''' <summary>
    ''' Starts True so that closing by the cancel button, by the window frame or after an error
    ''' counts as canceled. Only ApplySelection sets it to False.
    ''' </summary>
    Private _Cancel As Boolean = True


    ''' <summary>
    ''' Determines whether the dialog was canceled.
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if canceled; otherwise, <c>false</c>.
    ''' </value>
    Public Property Cancel As Boolean
      Get
        Return Me._Cancel
      End Get
      Set(value As Boolean)
        Me._Cancel = value
      End Set
    End Property

    ''' <summary>
    ''' Gets the selected items.
    ''' </summary>
    ''' <value>
    ''' The selected items.
    ''' </value>
    Public ReadOnly Property SelectedItems As List(Of Object)
      Get
        ' A canceled dialog always reports an empty list and never a view model selection,
        ' whatever the grid still shows as selected.
        If Me._Cancel Then
          Return New List(Of Object)
        Else
          ' ToList builds a new list, so callers get a snapshot that later changes to the view
          ' model's selection do not affect.
          Return Me.VM.SelectedItems.ToList
        End If
      End Get
    End Property

    Public Property VM As IFindListViewModel
      Get
        Return TryCast(Me.DataContext, IFindListViewModel)
      End Get
      Set(value As IFindListViewModel)
        ' The handler is detached from the old view model before DataContext is replaced and
        ' attached to the new one. Without this, a replaced view model could still close this
        ' dialog, and setting the same model twice would add the handler twice.
        If Not IsNothing(Me.VM) Then RemoveHandler Me.VM.SelectionRequested, AddressOf Me.Evt_VM_SelectionRequested
        Me.DataContext = value
        If Not IsNothing(Me.VM) Then AddHandler Me.VM.SelectionRequested, AddressOf Me.Evt_VM_SelectionRequested
      End Set
    End Property


#End Region

#Region "Implementation of IViewStateManagerClient"

    Private _VSM As ViewStateManager

    ''' <summary>
    ''' Gets the view state manager (VSM).
    ''' </summary>
    Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
      Get
        ' Created lazily on first access and then reused. Me.VM must already be set here because
        ' its StorageKey is read.
        If IsNothing(Me._VSM) Then
          Me._VSM = New ViewStateManager()
          '-- assign storage key
          If Not String.IsNullOrEmpty(Me.VM.StorageKey) Then
            Me._VSM.ViewStates.Add(New WindowViewState(Me.VM.StorageKey, Me.VM.Settings))
          End If
        End If
        Return Me._VSM
      End Get
    End Property

#End Region

#Region " Event handler "

    ''' <summary>
    ''' The touch setting is made through the TouchManager type rather than this window. Any
    ''' exception from it is ignored so that loading goes on.
    ''' </summary>
    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
        '-- disable touch manager, because there are some events that are unexplained unhandled
        TouchManager.IsTouchEnabled = False
      Catch ex As Exception
      End Try
    End Sub

    Private Sub Evt_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click
      Try

        Me.Close()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
      Try

        Me.ApplySelection()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Raised by the view model, for example when a grid row is activated. e.Cancel reports back
    ''' whether the dialog stayed open: True when nothing was selected, False when it closed with a
    ''' result.
    ''' </summary>
    Private Sub Evt_VM_SelectionRequested(sender As Object, e As CancelEventArgs)
      Try

        Me.ApplySelection()
        e.Cancel = Me.Cancel

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' With no selection it shows an information message, leaves _Cancel True and keeps the window
    ''' open. Otherwise _Cancel is cleared before Close, so the caller reads Cancel = False once
    ''' ShowDialog returns.
    ''' </summary>
    Private Sub ApplySelection()
      If Me.VM.SelectedItems.Count = 0 Then
        System.Windows.MessageBox.Show("Bitte wählen Sie einen Eintrag aus.", "Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
      Else
        Me._Cancel = False
        Me.Close()
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Same as the handle-taking overload, with 0 passed as the parent window handle.
    ''' </summary>
    Public Shared Function ShowFindList(plisItemsSource As List(Of Object), plisFieldInfos As List(Of UserControls.FindListUserControl.FieldInfo), pstrTitle As String, penuSelectionMode As System.Windows.Controls.SelectionMode, pbolDisplayGrouping As Boolean, pstrSuchbegriff As String, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolDisplayHighlighting As Boolean = False, Optional pstrStorageKey As String = "", Optional pSettings As ISettings = Nothing, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Return ShowFindList(0, plisItemsSource, plisFieldInfos, pstrTitle, penuSelectionMode, pbolDisplayGrouping, pstrSuchbegriff, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolDisplayHighlighting, pstrStorageKey, pSettings, pbolShowWindowIcon)
    End Function

    ''' <summary>
    ''' Same as the main overload, with 0 passed as the parent window handle.
    ''' </summary>
    Public Shared Function ShowFindList(pDataContext As IFindListViewModel, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Return ShowFindList(0, pDataContext, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolShowWindowIcon)
    End Function

    ''' <summary>
    ''' Main entry: configures the window, shows it modally and maps the outcome to a list. A width
    ''' or height of 0 or less falls back to the defaults; for example, pintWidth = 0 and pintHeight
    ''' = 800 give a 1024 by 800 window. Any exception is shown to the user and turned into an empty
    ''' list, so this method does not return Nothing on that path.
    ''' </summary>
    Public Shared Function ShowFindList(pintHwndParent As Integer, pDataContext As IFindListViewModel, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Dim objDialog As FindList

      '-- find list dialog erstellen
      Try

        objDialog = New FindList()
        With objDialog
          .VM = pDataContext
          .HwndParent = pintHwndParent
          .SynchronizeParentWindowState = pbolSynchronizeParentWindowState
          .Height = If(pintHeight > 0, pintHeight, 600)
          .Width = If(pintWidth > 0, pintWidth, 1024)
          ' An empty or missing info text collapses the info panel entirely rather than showing an
          ' empty strip.
          .stpInfotext.Visibility = If(Not String.IsNullOrEmpty(pstrInfotext), Visibility.Visible, Visibility.Collapsed)
          .txbInfotext.Text = If(Not String.IsNullOrEmpty(pstrInfotext), pstrInfotext, "")
        End With

        '-- icon
        If pbolShowWindowIcon Then
          ' The pack URI uses the name of the assembly that holds this code, so the icon resource
          ' must live in that assembly at the given path.
          Dim executingAssembly = Assembly.GetExecutingAssembly()
          Dim executingAssemblyName As String = If(Not IsNothing(executingAssembly), executingAssembly.GetName().Name, "")
          If Not String.IsNullOrEmpty(executingAssemblyName) Then
            objDialog.Icon = New BitmapImage(New Uri(String.Format("pack://application:,,,/{0};component/common/dialogs/findlist/graphics/search_16.png", executingAssemblyName)))
          End If
        End If

        '-- dialog anzeigen
        objDialog.ShowDialog()

        '-- Abbruch prüfen
        If objDialog.Cancel Then
          Return New List(Of Object)
        Else
          Return objDialog.SelectedItems
        End If

      Catch exp As Exception
        CdMsgBox.ShowErr(exp, "", MessageBoxButton.OK)
        Return New List(Of Object)
      End Try

    End Function

    ''' <summary>
    ''' Builds a view model from raw items and column definitions, then hands it to the main
    ''' overload. Search-as-you-type and highlighting are always switched on here. An empty search
    ''' term is stored as Nothing, and saved view settings are loaded only when a storage key was
    ''' given.
    ''' </summary>
    Public Shared Function ShowFindList(pintHwndParent As Integer, plisItemsSource As List(Of Object), plisFieldInfos As List(Of UserControls.FindListUserControl.FieldInfo), pstrTitle As String, penuSelectionMode As System.Windows.Controls.SelectionMode, pbolDisplayGrouping As Boolean, pstrSuchbegriff As String, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolDisplayHighlighting As Boolean = False, Optional pstrStorageKey As String = "", Optional pSettings As ISettings = Nothing, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
      Dim objViewModel As UserControls.FindListUserControl.FindListUserControlViewModel

      '-- find list dialog viewmodel erstellen
      Try

        objViewModel = New UserControls.FindListUserControl.FindListUserControlViewModel(pSettings, pstrStorageKey) With {.FieldInfos = plisFieldInfos, _
                                                                                                                         .Items = plisItemsSource, _
                                                                                                                         .SelectionMode = penuSelectionMode, _
                                                                                                                         .DisplayGrouping = pbolDisplayGrouping, _
                                                                                                                         .SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff), _
                                                                                                                         .SearchAsYouType = True, _
                                                                                                                         .DisplaySearchAsYouType = True, _
                                                                                                                         .HighlightingEnabled = True, _
                                                                                                                         .DisplayHighlighting = True, _
                                                                                                                         .Title = pstrTitle}

        '-- view settings laden
        If Not String.IsNullOrEmpty(objViewModel.StorageKey) Then objViewModel.LoadSettings()

        '-- dialog erstellen
        Return FindList.ShowFindList(pintHwndParent, objViewModel, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolShowWindowIcon)

      Catch exp As Exception
        CdMsgBox.ShowErr(exp, "", MessageBoxButton.OK)
        Return New List(Of Object)
      End Try

    End Function

  End Class

End Namespace
