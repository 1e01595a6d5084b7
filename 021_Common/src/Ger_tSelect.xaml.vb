' Lets the user pick which of the project's devices go into the device-list report. When the
' window is first rendered, it fills the grid with copies of every device in the project data, all
' preselected. The link toggles the selection of every row. OK prints the selected devices, and
' both buttons close the window.
Imports System.Windows

Partial Public Class GerätSelect

  Public Sub New()

    InitializeComponent()

  End Sub

  Private Sub GerätSelect_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

    Try

      ' New objects are built rather than the project's own devices being listed, so ticking or
      ' unticking rows never changes IsSelected on the shared project data.
      Dim lstGeräteSelect As New List(Of DataObjects.Gerät)

      For Each Gerät As DataObjects.Gerät In Classes.ProjektData.Geräte
        lstGeräteSelect.Add(New DataObjects.Gerät With {.IsSelected = True, .Nummer = Gerät.Nummer,
                                                        .Bezeichnung = Gerät.Bezeichnung, .BildPfad = Gerät.BildPfad,
                                                        .Notizen = Gerät.Notizen})
      Next

      radgrdGerätSelect.ItemsSource = lstGeräteSelect

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_hypGeräteSelect_Click(sender As Object, e As RoutedEventArgs) Handles hypBildZuordnen.Click

    ' Static, so the value persists across clicks. It starts True to match the preselected grid,
    ' so the first click deselects all, the second selects all again, and so on.
    Static bChecked As Boolean = True

    Try
      bChecked = IIf(bChecked, False, True)

      CType(radgrdGerätSelect.ItemsSource, List(Of DataObjects.Gerät)).ForEach(
        Sub(x)
          x.IsSelected = bChecked
        End Sub)
      ' Rebind is needed because the list items were changed directly and the grid would otherwise
      ' keep showing the old check states.
      radgrdGerätSelect.Rebind()

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Serves both OK and Cancel and tells them apart by sender. Cancel only closes the window.
  ''' </summary>
  Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)

    Try

      If sender Is radbtnOK Then
        Dim lstSelectedGeräte = CType(radgrdGerätSelect.ItemsSource, List(Of DataObjects.Gerät)).FindAll(Function(x) x.IsSelected = True)

        ' With nothing selected the dialog stays open after the hint, because Exit Sub skips the
        ' Close below.
        If lstSelectedGeräte.Count = 0 Then
          MessageBox.Show("Sie haben keine Geräte für den Bericht ausgewählt.",
                          "Druckaufbereitung Geräteliste...",
                          MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If

        Call Classes.Reporting.PrintGeräteListe(lstSelectedGeräte)
      End If

      Me.Close()

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

End Class
