' Lets the user view and edit the position types for the current customer in a grid, then save
' them back. Once the window has rendered, the list is loaded and padded with default rows for the
' app codes Z, D and T, then bound to the grid. OK sends that same bound list back, so edits made
' in the grid are what gets saved. Cancel closes without sending anything.
Imports System.Windows
Imports Common.VB.Dialogs

Public Class Positionsarten

    ''' <summary>
    ''' App codes that must always appear in the grid. It is filled in InitControls before
    ''' CheckPositionsarten reads it.
    ''' </summary>
    Private _CheckAppCodes As List(Of String)

#Region "Events"

    ''' <summary>
    ''' Loading waits until the window content has rendered, so the grid exists when its ItemsSource
    ''' is set.
    ''' </summary>
    Private Sub Event_GerätNamen_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Call InitControls()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Private method"

    Private Sub InitControls()
        Try

            ' The list is rebuilt on every call, so the three required codes are never entered
            ' twice.
            _CheckAppCodes = New List(Of String)
            _CheckAppCodes.Add("Z")
            _CheckAppCodes.Add("D")
            _CheckAppCodes.Add("T")

            Dim listPositionsarten = SynchroData.GetDataPositionsarten

            Call CheckPositionsarten(listPositionsarten)

            ' Eine Liste an das RadGridView binden, damit die Zeilen bearbeitet  werden können
            Me.radgrdPosArten.ItemsSource = listPositionsarten

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a default row, with every flag True and the customer number from AppSettings, for each
    ''' required code missing from the loaded list. The list is changed in place, so the caller's
    ''' list gains the rows.
    ''' </summary>
    Private Sub CheckPositionsarten(ByRef pListPosArten As List(Of DataObjects.Positionsart))
        Try

            ' Alle Positionsarten mit Wert prüfen
            For Each AppCode In _CheckAppCodes
                ' Find returns Nothing only when no entry has that code. Existing entries,
                ' including any duplicates, stay exactly as loaded.
                If IsNothing(pListPosArten.Find(Function(fc) fc.AppCode = AppCode)) Then
                    ' Positionsart wurde nicht geladen, also einen Satz mit Default-Werten einfügen
                    pListPosArten.Add(New DataObjects.Positionsart With {
                                      .AppCode = AppCode,
                                      .KundeNr = AppSettings.KundeNr,
                                      .Artikel = True,
                                      .Datum = True,
                                      .Gewerk = True,
                                      .Hauptposition = True,
                                      .InterneNotizen = True,
                                      .Kurztext = True,
                                      .Leistung = True,
                                      .Los = True,
                                      .LVBaustein = True,
                                      .ManuellePosition = True,
                                      .Nachtrag = True,
                                      .Titel = True,
                                      .ZuAbschlaege = True})
                End If
            Next

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "RadButton Click event"

    Private Sub Event_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try

            ' Only the OK button saves. The cast works because ItemsSource is still the list bound
            ' in InitControls. Cancel skips straight to Close, so grid edits are discarded.
            If sender Is Me.radbtnOK Then
                ' Speichern und schließen
                Call SynchroData.SetDataPositionsartenWebServer(CType(Me.radgrdPosArten.ItemsSource, List(Of DataObjects.Positionsart)))
            End If

            Me.Close()

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
