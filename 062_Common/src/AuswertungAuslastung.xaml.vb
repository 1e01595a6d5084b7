' Shows the utilisation evaluation for one year. The constructor stores the year and the holiday
' flag, loads the year's rows into the shared DataSource through
' BZPData.ProjektData.GetDataAuswertungAuslastung, and writes a legend with the overall percentage
' when rows exist. DataSource and InklFeiertage are Shared, so every open instance sees the values
' from the most recent construction. After rendering, an empty result closes the window. Every
' step reports exceptions through CdMsgBox.ShowErr instead of letting them propagate.
Imports Common.VB.Classes
Imports System.ComponentModel
Imports System.Windows.Input

Public Class AuswertungAuslastung

#Region "Properties"

  ''' <summary>
  ''' Shared, so it is assigned in the constructor and read in the ContentRendered handler; a second
  ''' window replaces the list seen by the first.
  ''' </summary>
  Public Shared Property DataSource As List(Of DataObjects.DataObjectAuswertungAuslastung)

  ''' <summary>
  ''' Shared like DataSource, so the last constructed window decides its value for all instances.
  ''' </summary>
  Public Shared Property InklFeiertage As Boolean

  Public Property Jahr As Integer

#End Region

#Region "Methods"

  ''' <summary>
  ''' Builds the legend text from Jahr and the passed percentage, for example "...: 75 Prozent" for
  ''' 75.
  ''' </summary>
  Private Sub CreateLegende(pintAuslastungGesamtProz As Integer)
    Try
      Me.txbLegende.Text = "Gesamtauslastung für den Zeitraum: 01.01." & Me._Jahr.ToString & " - "
      ' A past year is reported up to its 31.12. The current year or a later one is reported only
      ' up to today's date.
      If Me._Jahr < Year(Date.Today) Then
        Me.txbLegende.Text += "31.12." & Me._Jahr.ToString
      Else
        Me.txbLegende.Text += Date.Today.ToString("dd.MM.yyyy")
      End If
      Me.txbLegende.Text += ": " & pintAuslastungGesamtProz.ToString & " Prozent"
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "Event-Handler"

  Private Sub Event_AuswertungFehlzeitenJahresübersicht_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    Try
      ' Closes only when a list was loaded and turned out empty. If the load threw and left
      ' DataSource as Nothing, the window stays open.
      If IsNothing(AuswertungAuslastung._DataSource) = False AndAlso AuswertungAuslastung._DataSource.Count = 0 Then
        Me.Close()
      End If
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub
  Private Sub Event_AuswertungFehlzeitenJahresübersicht_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
    Try
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "Construction"
  Public Sub New(pintJahr As Integer, pbolInklFeiertage As Boolean)
    Dim strVerfügbareArbeitszeit As String
    Dim intAuslastungGesamtProz As Integer

    Try
      ' ** The Call is required by the Windows Form Designer. **
      InitializeComponent()

      ' ** Add any initialization after the call to InitializeComponent(). **
      Me._Jahr = pintJahr
      AuswertungAuslastung.InklFeiertage = pbolInklFeiertage
      ' The calendar opens on January of the requested year.
      Me.radcalAuswertungJahresübersicht.DisplayDate = New Date(Me._Jahr, 1, 1)

      ' intAuslastungGesamtProz is set only through this call's arguments. If the call leaves it
      ' unchanged, the legend reads "0 Prozent".
      strVerfügbareArbeitszeit = String.Empty
      ' The wait cursor covers only the data load. The Catch block also resets it, so a failing
      ' load does not leave the cursor stuck.
      Me.Cursor = Cursors.Wait
      AuswertungAuslastung.DataSource = BZPData.ProjektData.GetDataAuswertungAuslastung(Me._Jahr, strVerfügbareArbeitszeit, intAuslastungGesamtProz)
      Me.Cursor = Nothing
      ' An empty result leaves the legend blank. The ContentRendered handler then closes the
      ' window.
      If AuswertungAuslastung.DataSource.Count = 0 Then
        Dim strText As String = ""
      Else
        Me.CreateLegende(intAuslastungGesamtProz)
      End If

    Catch ex As Exception
      Me.Cursor = Nothing
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub
#End Region

End Class
