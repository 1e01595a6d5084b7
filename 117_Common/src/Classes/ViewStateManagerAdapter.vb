' Lets the Dokumentenmanagement module store and restore the layout of its views through this
' application's ViewStateManager. RegisterControl wraps each supported control in a ViewState that
' uses the settings given to the constructor. It adds that ViewState to the single manager that
' RestoreViewState and StoreViewState forward to.
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.Utils
Imports System.Windows

Namespace Classes

  Public Class ViewStateManagerAdapter
    Implements Dokumentenmanagement.Interfaces.IViewStateManager

#Region "'Fields'"
    Private _VSM As New ViewStateManager
    Private _Settings As ISettings
#End Region

#Region "'Constructors'"
    Public Sub New(pSettings As ISettings)
      _Settings = pSettings
    End Sub
#End Region

#Region "'Public Methods'"
    Public Sub RestoreViewState(pView As System.Windows.FrameworkElement) Implements Dokumentenmanagement.Interfaces.IViewStateManager.RestoreViewState
      _VSM.RestoreViewState(pView)
    End Sub

    Public Sub StoreViewState(pView As System.Windows.FrameworkElement) Implements Dokumentenmanagement.Interfaces.IViewStateManager.StoreViewState
      _VSM.StoreViewState(pView)
    End Sub

    Public Sub RegisterControl(pstrViewName As String, pControl As System.Windows.FrameworkElement) Implements Dokumentenmanagement.Interfaces.IViewStateManager.RegisterControl
      If String.IsNullOrEmpty(pstrViewName) Then
        Throw New ArgumentException("pstrViewName darf nicht leer sein.", "pstrViewName")
      End If
      If IsNothing(pControl) Then
        Throw New ArgumentNullException("pControl")
      End If
      ' A Window is accepted without a name because WindowViewState is created without the control
      ' name; every other supported control passes its name on.
      If String.IsNullOrEmpty(pControl.Name) And TypeOf pControl Is Window = False Then
        Throw New ArgumentException("pControl.Name darf nicht leer sein.", "pControl.Name")
      End If

      ' All controls registered under one view name share this sub key, e.g. "Dokumente" gives
      ' "VSM_Dokumente".
      Dim lstrRSSubKey As String = "VSM_" & pstrViewName
      Dim lViewState As ViewStateBase = Nothing

      ' Select Case True runs the first Case whose type test is true.
      Select Case True 'Case TrueTrick
        Case TypeOf pControl Is System.Windows.Controls.Grid
          lViewState = New GridViewState(lstrRSSubKey, pControl.Name, _Settings)
        Case TypeOf pControl Is Telerik.Windows.Controls.RadExpander
          lViewState = New RadExpanderViewState(lstrRSSubKey, pControl.Name, _Settings)
        Case TypeOf pControl Is Telerik.Windows.Controls.RadGridView
          lViewState = New RadGridViewViewState(lstrRSSubKey, pControl.Name, _Settings)
        Case TypeOf pControl Is Window
          lViewState = New WindowViewState(lstrRSSubKey, _Settings)
        Case Else
      End Select

      ' Unsupported types are only logged as a warning and skipped, because RegisterControl is
      ' called for many controls; no exception reaches the caller.
      If IsNothing(lViewState) = True Then
        'alle anderen Datentypen werden nicht unterstützt. Kein Fehler wegen so vieler Aufrufe.
        Common.VB.Classes.Logging.Logger.WriteEntry("ViewStateManagerAdapter.RegisterControl:  Der Datentyp " & pControl.GetType().Name & " des Steuerelements " & pControl.Name & " wird nicht unterstützt.", System.Diagnostics.TraceEventType.Warning, "")
      Else
        _VSM.ViewStates.Add(lViewState)
      End If
    End Sub
#End Region

  End Class
End Namespace
