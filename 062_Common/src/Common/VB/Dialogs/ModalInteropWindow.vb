Imports System.Windows
Imports Common.VB.Classes

Namespace Common.VB.Dialogs
  ''' <summary>
  ''' Modales Fenster, das auf Grundlage der Interop-Klasse einem anderen Fenster 
  ''' anhängt, so dass immer oberhalb des Eltern-Fensters angezeigt wird.
  ''' </summary>
  Public Class ModalInteropWindow
    Inherits Window

#Region "Fields"

    Private _HwndParent As Integer
    Private _SynchronizeParentWindowState As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Neue Instanz anlegen.
    ''' </summary>
    Public Sub New()
      MyBase.New
      _HwndParent = 0
      _SynchronizeParentWindowState = False
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gibt ein Handle für das Fenster zurück, das Eigentümer dieses Fensters ist.
    ''' </summary>
    Public Property HwndParent As Integer
      Get
        Return _HwndParent
      End Get
      Set(Value As Integer)
        _HwndParent = Value
        ' Zero means no parent, so no owner is attached. Setting zero later does not detach an
        ' owner attached earlier.
        If _HwndParent <> 0 Then
          WindowHelper.SetParentWindow(New System.IntPtr(_HwndParent), Me)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gibt es an, ob Größenänderungen am Fenster auch auf das Eltern-Fenster angewendet werden sollen.
    ''' </summary>
    Public Property SynchronizeParentWindowState() As Boolean
      Get
        Return _SynchronizeParentWindowState
      End Get
      Set(Value As Boolean)
        _SynchronizeParentWindowState = Value
      End Set
    End Property

#End Region

#Region "Methods"

    Private Sub Evt_Window_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
      ' The Static keeps this window's state from the previous StateChanged call. Without it a
      ' restore from Minimized could not be told apart from a switch between Normal and Maximized.
      Static local As WindowState = WindowState.Normal
      Dim ptrParent As IntPtr

      ' Wenn Propertie aktiviert und Fenster-Handle gesetzt ist
      ' --> synchronisieren
      If SynchronizeParentWindowState And HwndParent <> 0 Then
        ptrParent = New IntPtr(HwndParent)
        ' Dieses Fenster wurde minimiert: Eltern-Fenster aktivieren und minimieren
        If WindowState = WindowState.Minimized Then
          ' The parent is enabled before it is minimized and disabled again after it is restored.
          ' It is usable only while this window is minimized.
          WindowHelper.EnableWindow(ptrParent)
          WindowHelper.MinimizeWindow(ptrParent)
          ' Dieses Fenster wurde wiederhergestellt: Eltern-Fenster wiederherstellen und deaktivieren
        ElseIf local = WindowState.Minimized Then
          WindowHelper.RestoreWindow(ptrParent)
          WindowHelper.DisableWindow(ptrParent)
        End If
      End If

      ' This must stay after the checks above, so that they compare against the old state and not
      ' the new one.
      local = WindowState
    End Sub

#End Region

  End Class
End Namespace
