Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Common.VB.Interfaces

Namespace Common.VB.UserControls.FindListUserControl
''' <summary>
''' Contract for the view model behind the find list control. LoadSettings runs when the first item
''' is added, and SaveSettings runs when the window closes.
''' </summary>
Public Interface IFindListViewModel

    ''' <summary>
    ''' ReadOnly only stops the collection from being replaced; items can still be added or removed.
    ''' </summary>
    ReadOnly Property SelectedItems As ObservableCollection(Of Object)

    ''' <summary>
    ''' Löscht alle Zeilen
    ''' </summary>
    Sub ClearItems()

    ''' <summary>
    ''' Ruft den Fensterkopfertext als Fallback basierend auf den aktuellen Properties ab oder ruft von der Klasse abhängig implementierten Text ab
    ''' </summary>
    ReadOnly Property WindowTitle As String

    ''' <summary>
    ''' Soll die aktuelle Auftragnummer geben
    ''' </summary>
    ReadOnly Property StorageKey As String

    ''' <summary>
    ''' Soll bei der Schließung des Fensters vom Codexpanel ausgeführt werden, um die aktuellen Einstellungen sichern
    ''' </summary>
    Sub SaveSettings()

    ''' <summary>
    ''' Soll beim Hinzufügen des ersten Elements ausgeführt werden, um die gesicherten Einstellungen zu laden
    ''' </summary>
    Sub LoadSettings()

    ''' <summary>
    ''' Zugriff auf die Einstellungsdatei sollte ausschließlich über diese Schnittstelle erfolgen, nicht direkt. Es ist möglich, getesteten Code in einer abgeleiteten Klasse zu kapseln
    ''' </summary>
    ReadOnly Property Settings As ISettings

    ''' <summary>
    ''' A handler can set Cancel to True to refuse the requested selection.
    ''' </summary>
    Event SelectionRequested As EventHandler(Of CancelEventArgs)
End Interface
End Namespace
