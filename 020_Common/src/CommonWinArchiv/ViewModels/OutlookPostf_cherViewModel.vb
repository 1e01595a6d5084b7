' Manages the editable list of mail folders for a settings view. LoadMailFoldersAsync fetches the
' folders from the MailOrdnerService on a worker task. Back on the caller's context, it forces
' default folders visible, sorts the list and installs it through the MailFolders setter, which
' hooks each folder's PropertyChanged. That handler enforces rules per folder as the user edits: a
' default folder cannot be hidden, and no folder may be both the monitoring folder and the
' closed-projects folder. SaveMailFolders checks that at most one folder of each kind is flagged
' before passing the list to the service, and every failure is shown in a dialog rather than
' thrown.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports CommonWinArchiv.Classes
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Namespace CommonWinArchiv.ViewModels
Public Class OutlookPostfächerViewModel
  Inherits PropertyChangedBase

#Region "Constants"

  Public Const AnzeigenSpalteAnzeigenPropertyName As String = "AnzeigenSpalteAnzeigen"
  Public Const IsBusyPropertyName As String = "IsBusy"
  Public Const LastModifiedPropertyName As String = "LastModified"
  Public Const MailFoldersPropertyName As String = "MailFolders"

#End Region ' Constants

#Region "Private Fields"

  Private _AnzeigenSpalteAnzeigen As Boolean = False
  Private _IsBusy As Boolean = False
  ''' <summary>
  ''' Starts as an empty collection, so LastModified, SelectAll and DeselectAll work before any load
  ''' has finished.
  ''' </summary>
  Private _MailFolders As New ObservableCollection(Of MailOrdner)

#End Region ' Private Fields

#Region "Public Properties"

  Public Property AnzeigenSpalteAnzeigen As Boolean
    Get
      Return _AnzeigenSpalteAnzeigen
    End Get
    Set(value As Boolean)
      If value <> _AnzeigenSpalteAnzeigen Then
        _AnzeigenSpalteAnzeigen = value
        OnPropertyChanged(AnzeigenSpalteAnzeigenPropertyName)
      End If
    End Set
  End Property

  Public Property IsBusy As Boolean
    Get
      Return _IsBusy
    End Get
    Set(value As Boolean)
      If value <> _IsBusy Then
        _IsBusy = value
        OnPropertyChanged(IsBusyPropertyName)
      End If
    End Set
  End Property

  Public ReadOnly Property LastModified As String
    Get
      ' Stays empty when there are no folders, when none has both an edit timestamp and an editor,
      ' or when an exception occurs.
      LastModified = ""
      Try
        Dim txt = ""
        If MailFolders.Count > 0 Then
          ' Takes the most recently edited folder among those with both fields set; for example,
          ' entries edited at 10:00 and 12:30 yield the 12:30 one.
          Dim mf = (From f In MailFolders Where f.GeaendertWann.HasValue And Not String.IsNullOrEmpty(f.GeaendertWer) Order By f.GeaendertWann.Value Descending).FirstOrDefault

          If Not IsNothing(mf) Then
            txt = "Letzte Änderung:   " & "von: " & mf.GeaendertWer
            txt &= "   am: " & mf.GeaendertWann.Value.ToString("dd.MM.yyyy HH:mm")
          End If
        End If
        LastModified = txt

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Get
  End Property

  Public Property MailFolders As ObservableCollection(Of MailOrdner)
    Get
      Return _MailFolders
    End Get
    Set
      _MailFolders = Value

      ' Hooks only the items of the new collection; removing before adding keeps a folder from
      ' being subscribed twice when the setter receives items that are already hooked.
      For Each mf In _MailFolders
        RemoveHandler mf.PropertyChanged, AddressOf Event_MailOrdner_PropertyChanged
        AddHandler mf.PropertyChanged, AddressOf Event_MailOrdner_PropertyChanged
      Next
      OnPropertyChanged(MailFoldersPropertyName)
      ' Raised here because LastModified is computed from the collection; edits to single folders
      ' do not raise it.
      OnPropertyChanged(LastModifiedPropertyName)
    End Set
  End Property

#End Region ' Public Properties

#Region "Private Properties"

  ''' <summary>
  ''' Set only in the constructor, through the auto-property backing field.
  ''' </summary>
  Private ReadOnly Property MailOrdnerService As MailOrdnerService

#End Region ' Private Properties

#Region "Konstruktor mit MailOrdnerService"
  Public Sub New(pMailOrdnerService As MailOrdnerService)
    _MailOrdnerService = pMailOrdnerService
  End Sub
#End Region ' Konstruktor mit MailOrdnerService

#Region "Public Methods"

  ''' <summary>
  ''' Resets each folder's visibility to its DefaultOrdner flag, so afterwards exactly the default
  ''' folders are shown.
  ''' </summary>
  Public Sub DeselectAll()
    Try
      Dim liMf = MailFolders.ToList
      liMf.ForEach(Sub(mo)
                     mo.Anzeigen = mo.DefaultOrdner
                   End Sub)
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_MailOrdner_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    Try
      Dim moa = DirectCast(sender, MailOrdner)
      If e.PropertyName = "Anzeigen" Then
        ' Setting Anzeigen back to True re-enters this handler, but the condition is then false,
        ' so the recursion stops after one level.
        If moa.Anzeigen = False And moa.DefaultOrdner = True Then
          MessageBox.Show($"{moa.OrdnerName}:{Environment.NewLine}Dieser Ordner darf nicht deaktiviert werden.{Environment.NewLine}Dieser Ordner wird immer angezeigt.",
                          "Info Outlook Postfächer...", MessageBoxButton.OK, MessageBoxImage.Information)
          moa.Anzeigen = True
        End If
      End If

      If e.PropertyName = "AbgeschlosseneProjekteOrdner" Then
        If moa.AbgeschlosseneProjekteOrdner = True Then
          ' moa already carries the closed-projects flag, so finding it among the monitoring
          ' folders means it holds both flags; clearing the flag re-enters the handler, and the
          ' outer check then fails.
          If Not IsNothing((From f In MailFolders Where f.UeberwachungsOrdner).ToList.FirstOrDefault(Function(f) f Is moa)) Then
            MessageBox.Show($"Der Ordner für abgeschlossene Projekte und der Überwachungsordner müssen verschieden sein.",
                            "Info Outlook Postfächer...", MessageBoxButton.OK, MessageBoxImage.Information)
            moa.AbgeschlosseneProjekteOrdner = False
          End If
        End If
      End If

      If e.PropertyName = "UeberwachungsOrdner" Then
        If moa.UeberwachungsOrdner = True Then
          ' Mirror of the closed-projects check: a folder that is already the closed-projects
          ' folder cannot also become the monitoring folder.
          If Not IsNothing((From f In MailFolders Where f.AbgeschlosseneProjekteOrdner).ToList.FirstOrDefault(Function(f) f Is moa)) Then
            MessageBox.Show($"Der Ordner für abgeschlossene Projekte und der Überwachungsordner müssen verschieden sein.",
                            "Info Outlook Postfächer...", MessageBoxButton.OK, MessageBoxImage.Information)
            moa.UeberwachungsOrdner = False
          End If
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Public Sub LoadMailFoldersAsync()
    Try
      ' The continuation reads Message after the task ends; a non-empty value is treated as a load
      ' error, and the result is discarded.
      Dim Message = ""
      IsBusy = True
      ' The continuation uses the calling thread's synchronization context, so the caller must run
      ' on the UI thread for IsBusy and MailFolders to be updated there.
      Task.Factory.StartNew(Function() MailOrdnerService.GetDataMailOrdner(Message)). _
              ContinueWith(Sub(t)
                             Try
                               ' Cleared first, so the busy flag resets on every outcome: fault,
                               ' error message or success.
                               IsBusy = False
                               If t.IsFaulted Then
                                 CdMsgBox.ShowErr(t.Exception, "", MessageBoxButton.OK)
                                 Return
                               End If

                               If Not String.IsNullOrEmpty(Message) Then
                                 Dim txt = "Fehler beim Einlesen der Mail-Ordner"
                                 Call CdMsgBox.ShowMsg(txt, "Fehlermeldung", txt & Environment.NewLine & Environment.NewLine & Message, "Details",
                                                       MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                 Return
                               End If

                               LoadMailFoldersCompleted(t.Result)
                             Catch ex As Exception
                               CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                             End Try
                           End Sub, TaskScheduler.FromCurrentSynchronizationContext)

    Catch ex As Exception
      ' Reached only if starting the task fails; failures inside the task surface through
      ' t.IsFaulted instead.
      IsBusy = False
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub LoadMailFoldersCompleted(plisMailFolders As List(Of MailOrdner))
    Try
      Dim LiMf = plisMailFolders
      ' Default folders are forced visible before sorting so that they land in the visible group.
      Dim liDefaultMf = (From mo In LiMf Where mo.DefaultOrdner).ToList
      liDefaultMf.ForEach(Sub(mo) mo.Anzeigen = True)
      ' Sorts the visible folders first (True sorts above False when descending), then orders by
      ' name; for example, visible B, hidden A and hidden default C become B, C, A.
      LiMf = (From mo In LiMf Order By mo.Anzeigen Descending, mo.OrdnerName).ToList

      ' Assigning through the property, not the field, subscribes the edit rules and raises both
      ' change notifications.
      MailFolders = New ObservableCollection(Of MailOrdner)(LiMf)

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub


  ''' <summary>
  ''' Returns True only after both uniqueness checks pass and the service reports no message.
  ''' </summary>
  Public Function SaveMailFolders() As Boolean
    SaveMailFolders = False
    Try
      Dim li = (From fc In MailFolders Select fc).ToList()
      Dim anzUeberwachungsOrdner = li.FindAll(Function(fc) fc.UeberwachungsOrdner)

      ' Zero flagged folders is allowed; only two or more block saving.
      If 1 < anzUeberwachungsOrdner.Count Then
        MessageBox.Show("Sie dürfen nur einen Überwachungsordner definieren.", "Sie haben " & anzUeberwachungsOrdner.Count.ToString() & " Überwachungsordner definiert...",
                        MessageBoxButton.OK, MessageBoxImage.Information)
        Return False
      End If

      li = (From fc In MailFolders Select fc).ToList()
      Dim anzOrdnerAbgeschlosseneProjekte = li.FindAll(Function(fc) fc.AbgeschlosseneProjekteOrdner)

      If 1 < anzOrdnerAbgeschlosseneProjekte.Count Then
        MessageBox.Show("Sie dürfen nur einen Ordner für abgeschlossene Projekte definieren.", "Sie haben " & anzOrdnerAbgeschlosseneProjekte.Count.ToString() & " Ordner für abgeschlossene Projekte definiert...",
                        MessageBoxButton.OK, MessageBoxImage.Information)
        Return False
      End If

      Dim Message As String = ""

      ' Runs synchronously on the caller's thread, unlike the load.
      Call MailOrdnerService.SetDataMailOrdner((From f In MailFolders Select f).ToList, Message)

      If Not String.IsNullOrEmpty(Message) Then
        Dim txt = "Fehler beim Speichern der Mail-Ordner"
        Call CdMsgBox.ShowMsg(txt, "Fehlermeldung", txt & Environment.NewLine & Environment.NewLine & Message, "Details",
                              MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

        Return False
      End If
      SaveMailFolders = True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Function

  ''' <summary>
  ''' Marks every folder visible, default or not.
  ''' </summary>
  Public Sub SelectAll()
    Try
      Dim liMF = MailFolders.ToList
      liMF.ForEach(Sub(mo)
                     mo.Anzeigen = True
                   End Sub)
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

#End Region ' Public Methods

End Class
End Namespace
