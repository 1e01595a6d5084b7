' In this class the times for different hourly wages are entered. Since the order of the hourly wages loaded into the grid 
' does not match the tabindex, it is difficult to handle the Key_Down, Up, Left, Right events.
' That's why this class is a little more complex than expected.


Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Dialogs
Imports DataObjects
Imports Telerik.Windows.Controls

''' <summary>
''' A WPF window in which hours are entered per wage type in a RadGridView bound to a list of
''' DataObjectLohnart items. The caller assigns StundenLohnartverbucht, which also binds the grid,
''' shows the window and then reads Cancel. Cancel starts as True and becomes False only through the
''' OK button, Enter on the last row or F9. Every path ends in Close, and the Closing handler keeps
''' the window open when an accepted table totals more than 24 hours. Hours are written straight
''' onto the list's items, so the caller reads its results from the same objects it passed in.
''' </summary>
Public Class StundenLohnart

  ''' <summary>
  ''' When True, OK is accepted only if at most one wage type has positive hours.
  ''' </summary>
  Public Property ImpoZeitApp As Boolean
  Private _StundenLohnartverbucht As List(Of DataObjectLohnart)
  Public Property StundenLohnartverbucht As List(Of DataObjectLohnart)
    Get
      Return _StundenLohnartverbucht
    End Get
    Set(value As List(Of DataObjectLohnart))
      _StundenLohnartverbucht = value
      ' Assigning the list also sets the grid source, so it must be set before the window is
      ' rendered, because ContentRendered reads ItemsSource as a List.
      radgrdArbeitszeiten.ItemsSource = _StundenLohnartverbucht
      Exit Property
    End Set
  End Property
  ''' <summary>
  ''' Ret 
  ''' False: Daten erfassen
  ''' True : Dialog wurde mit Cancel geschlossen
  ''' </summary>
  Private _Cancel As Boolean = True
  ''' <summary>
  ''' True means the entered hours are discarded. It is also True when the window is closed by its
  ''' title bar, because no handler changes it on that path.
  ''' </summary>
  Public Property Cancel As Boolean
    Get
      Return _Cancel
    End Get
    Set(value As Boolean)
      _Cancel = value
    End Set
  End Property


#Region "Form"
  Private Sub Event_hypZurücksetzen_Click(sender As Object, e As RoutedEventArgs)

    Try
      With radgrdArbeitszeiten
        For Each StundenLohn As DataObjectLohnart In .ItemsSource
          StundenLohn.Stunden = 0
        Next
        ' Rebind makes the grid show the zeroed values.
        .Rebind()
      End With
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub
  ''' <summary>
  ''' Rueckgabe des Stundenbuttons
  ''' </summary>
  Private Sub Event_radbtnStundenerfassungOKCancel_Click(sender As Object, e As RoutedEventArgs)

    Dim ZähleLohnart As Integer

    Try
      ' The button is recognised by its Name. Any other sender leaves _Cancel unchanged but still
      ' closes the window.
      If TypeOf sender Is RadButton AndAlso CType(sender, RadButton).Name = "radbtnStundenerfassungOK" Then
        If Me.ImpoZeitApp = True Then
          ZähleLohnart = 0
          For Each Lohnart As DataObjectLohnart In radgrdArbeitszeiten.ItemsSource
            ' Only positive hours count here, so a row with negative hours does not count as a
            ' booked wage type.
            If Lohnart.Stunden > 0 Then
              ZähleLohnart += 1
            End If
          Next
          ' Example: 3 hours on one wage type and 2 on another gives a count of 2. The message is
          ' shown and the window stays open with _Cancel unchanged.
          If ZähleLohnart > 1 Then
            MessageBox.Show("Diese Buchung wurde über die Contoso ZeitApp erfasst." & vbCrLf & "Sie haben Buchungen auf " & ZähleLohnart.ToString & " unterschiedliche Lohnarten vorgenommen." & vbCrLf & "Es sind nur Buchungen auf eine Lohnarten möglich.",
                            "Prüfe Buchungen...",
                            MessageBoxButton.OK,
                            MessageBoxImage.Information)
            Exit Sub
          End If



        End If
        ' Closing then runs the 24-hour check, which can still keep the window open.
        _Cancel = False   ' Stundentabelle übernehmen
      ElseIf TypeOf sender Is RadButton AndAlso CType(sender, RadButton).Name = "radbtnStundenerfassungCancel" Then
        _Cancel = True    ' Stundentabelle NICHT übernehmen
      End If
      Me.Close()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub


#End Region



#Region "Grid"


  ''' <summary>
  ''' Hinweis: Daten werden an der aufrufenden Klasse verarbeitet
  ''' </summary>
  Private Sub Event_radgrdArbeitszeiten_PreviewKeyDown(sender As Object, e As KeyEventArgs)

    Dim DataItem As DataObjectLohnart

    Try

      ' Enter closes the window only on the last row in the grid's display order. Otherwise the
      ' grid's own Enter handling runs, because e.Handled stays False.
      If e.Key = Key.Enter Then
        ' nach der letzten Lohnart wird abgebrochen
        DataItem = CType(CType(e.Source, Telerik.Windows.Controls.RadGridView).CurrentItem, DataObjectLohnart)
        DataItem = CType(CType(e.Source, Telerik.Windows.Controls.RadGridView).CurrentCellInfo.Item, DataObjectLohnart)

        If Not IsNothing(DataItem) Then
          ' letzter Datensatz erreicht?
          For i As Integer = 0 To radgrdArbeitszeiten.Items.Count - 1
            Dim zget As DataObjectLohnart
            zget = CType(radgrdArbeitszeiten.Items(i), DataObjectLohnart)
            ' Rows are matched by Nummer, and the first match decides. Example: with 4 rows and
            ' the current item at index 3, 3 < 3 is false, so the window closes with the table
            ' accepted.
            If DataItem.Nummer = zget.Nummer Then
              If i < radgrdArbeitszeiten.Items.Count - 1 Then Exit For
              _Cancel = False   ' Stundentabelle übernehmen
              Me.Close()
              e.Handled = True
              Exit For
            End If
          Next
        End If
      ElseIf e.Key = Key.Escape Then
        ' The Closing check is skipped because _Cancel is True.
        _Cancel = True        ' Stundentabelle NICHT übernehmen
        Me.Close()
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub radgrdcolStunden_PreviewKeyDown(sender As Object, e As KeyEventArgs)

  End Sub
  Public Sub New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()
    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
  End Sub
#End Region

  Private Sub Event_StundenLohnart_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

    Dim SummeGesamtstunden As Double

    Try
      ' The total includes negative hours. Example: 8 + 8 + 9 = 25 is above 24, so e.Cancel keeps
      ' the window open, while exactly 24 passes.
      If _Cancel = False Then
        SummeGesamtstunden = 0
        For Each Lohnart As DataObjectLohnart In radgrdArbeitszeiten.ItemsSource
          SummeGesamtstunden = SummeGesamtstunden + Lohnart.Stunden
        Next
        If SummeGesamtstunden > 24 Then
          MessageBox.Show("Sie dürfen max. 24 Std. pro Tag verbuchen",
                          "prüfe Gesamtstunden...",
                          MessageBoxButton.OK,
                          MessageBoxImage.Information)

          ' _Cancel stays False, so a later close attempt runs this check again.
          e.Cancel = True
        End If
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Beim Start des Formulars wird die erste Zeile markiert,
  ''' weil sonst nur hochgezählt wird, ohne dass die Zeile sich bewegt.
  ''' </summary>
  Private Sub Event_StundenLohnart_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

    Dim zget As DataObjectLohnart
    Dim CellInfo As GridViewCellInfo

    Try
      ' This uses the first item in list order and the first column, not necessarily the first row
      ' the grid displays.
      If CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart)).Count > 0 Then
        zget = CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart))(0)
        CellInfo = New GridViewCellInfo(zget, radgrdArbeitszeiten.Columns(0), radgrdArbeitszeiten)
        radgrdArbeitszeiten.CurrentCellInfo = CellInfo
        radgrdArbeitszeiten.BeginEdit()
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub
  Private Sub Event_Window_KeyDown(sender As Object, e As KeyEventArgs)
    Try
      ' F9 accepts the table without the single-wage-type check of the OK button. Only the 24-hour
      ' check in Closing applies.
      If (e.Key = Key.F9) Then
        _Cancel = False
        Me.Close()
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_btnMinusStd_Click(sender As Object, e As RoutedEventArgs)

    Dim dl As DataObjectLohnart

    Try
      If TypeOf (sender) Is Button Then
        Dim bds As Object
        ' The button's Tag holds the Nummer of its row. Find returns the first item with that
        ' Nummer, or Nothing, in which case nothing changes.
        bds = CType(sender, Button).Tag
        dl = CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart)).Find(
                          Function(fc As DataObjectLohnart)
                            Return fc.Nummer = bds
                          End Function)
        If Not IsNothing(dl) Then
          ' The sign of the hours is toggled: 2.5 becomes -2.5 and -2.5 becomes 2.5, while 0 is
          ' left as it is.
          If dl.Stunden <> 0 Then
            If dl.Stunden < 0 Then
              dl.Stunden = Math.Abs(dl.Stunden)
            ElseIf dl.Stunden > 0 Then
              dl.Stunden = -Math.Abs(dl.Stunden)
            End If
          End If
        End If
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub
  ''' <summary>
  ''' This runs on KeyUp, after the grid has handled the arrow key itself. It then moves the current
  ''' cell to the neighbour in list order, so that Up and Down follow the list rather than the
  ''' grid's display order.
  ''' </summary>
  Private Sub radgrdArbeitszeiten_KeyUp(sender As Object, e As KeyEventArgs) Handles radgrdArbeitszeiten.KeyUp

    Dim isOK As Boolean
    Dim celli As GridViewCellInfo
    Dim dljetzt As DataObjectLohnart

    Try


      If e.Key = Key.Up Or e.Key = Key.Down Then
        If CType(CType(sender, RadGridView).CurrentCellInfo.Column, GridViewDataColumn).Name = "radgrdcolStunden" Then

          dljetzt = CType(CType(sender, RadGridView).CurrentCellInfo.Item, DataObjectLohnart)
          For pos As Integer = 0 To CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart)).Count
            ' The current item is found by reference identity, not by Nummer.
            If CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart))(pos) Is dljetzt Then
              isOK = False
              If e.Key = Key.Down Then
                ' Example: with 5 items and pos 4, Down does nothing, and with pos 0, Up does
                ' nothing. In those cases the grid keeps the position its own key handling chose.
                If pos < CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart)).Count - 1 Then
                  celli = New GridViewCellInfo(CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart))(pos + 1), radgrdcolStunden, radgrdArbeitszeiten)
                  isOK = True
                End If
              ElseIf e.Key = Key.Up Then
                If pos > 0 Then
                  celli = New GridViewCellInfo(CType(radgrdArbeitszeiten.ItemsSource, List(Of DataObjectLohnart))(pos - 1), radgrdcolStunden, radgrdArbeitszeiten)
                  isOK = True
                End If
              End If
              If isOK = False Then Exit For
              ' The new cell is always in the hours column, and BeginEdit opens it for typing
              ' right away.
              radgrdArbeitszeiten.CurrentCellInfo = celli
              radgrdArbeitszeiten.BeginEdit()
              Exit For
            End If
          Next
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub
End Class
