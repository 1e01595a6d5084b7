' Shows one employee's absences for a year on a Telerik calendar, with a colour legend that counts
' absence days per category. The constructor stores the year, employee number, name, project-kind
' filter and holiday flag, and loads the absence rows. It builds the header and legend only when
' rows exist, and ContentRendered closes the window when the load returned an empty list. The rows
' and the holiday flag live in Shared fields exposed through Shared properties.
' DayButtonStyleSelector reads them there while styling each day button, so they hold whatever the
' most recently constructed window set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls.Calendar

Class AuswertungFehlzeitenJahresübersicht


#Region "Properties"

    Private _Nummer As String
    Private _Name As String

    ''' <summary>
    ''' Project-kind filter: 0 means all kinds, and any other value is looked up in
    ''' AppSettings.ProjektListStandard for its label.
    ''' </summary>
    Private _StdPrjIndex As Integer

    Private _Jahr As Integer

    ''' <summary>
    ''' Shared so that DayButtonStyleSelector can read it through InklFeiertage; every instance of
    ''' the window shares this one value.
    ''' </summary>
    Private Shared _InklFeiertage As Boolean
    ''' <summary>
    ''' Legend categories with their day counts, filled by CreateLegende from DefineProjektFarbe.
    ''' </summary>
    Private _ProjektFarben As New List(Of ProjektFarbe)

#End Region

    ''' <summary>
    ''' Shared absence rows for the displayed year, read by DayButtonStyleSelector through
    ''' DataSource; Nothing until a constructor has assigned it.
    ''' </summary>
    Private Shared _DataSource As List(Of DataObjects.DataObjectAuswertungAbwesenheitJahresübersicht)

    Private Sub Event_AuswertungFehlzeitenJahresübersicht_ContentRendered(sender As System.Object, e As System.EventArgs) Handles Me.ContentRendered
        Try

            ' The constructor has already shown the no-data message, so an empty list just closes
            ' the window once it has rendered; a Nothing list leaves it open.
            If Not IsNothing(_DataSource) AndAlso _DataSource.Count = 0 Then
                Me.Close()
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_AuswertungFehlzeitenJahresübersicht_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub

#Region "Constructor"

    Public Sub New(pintJahr As Integer, pstrNummer As String, pstrName As String, pintStdPrjIndex As Integer, pbolInklFeiertage As Boolean)

        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            _Jahr = pintJahr
            _Nummer = pstrNummer
            _Name = pstrName
            _StdPrjIndex = pintStdPrjIndex
            _InklFeiertage = pbolInklFeiertage

            ' Opens the calendar on the first of January of the requested year.
            radcalAuswertungJahresübersicht.DisplayDate = New Date(_Jahr, 1, 1)

            Dim _strSQL As String = String.Empty
            ' _strSQL is passed in empty, and the returned list replaces the Shared rows seen by
            ' every window of this class and by the style selector.
            _DataSource = PlanData.ProjektData.GetDataAuswertungFehlzeitenJahresübersicht(_Nummer, _StdPrjIndex, _Jahr, _strSQL)

            ' An empty result only informs the user: header and legend stay unbuilt and
            ' ContentRendered closes the window. With a nonzero filter whose kind is not in
            ' ProjektListStandard, no message appears.
            If _DataSource.Count = 0 Then
                If _StdPrjIndex = 0 Then
                    MessageBox.Show("Für Mitarbeiter: " & _Name & " liegen keine Abwesenheitszeiten für das Jahr: " & _Jahr.ToString & " vor.", "Abwesenheit-Jahresübersicht... ", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    Dim mPrjStd = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = _StdPrjIndex)
                    If Not IsNothing(mPrjStd) Then
                        MessageBox.Show("Für Mitarbeiter: " & _Name & " liegen keine Abwesenheitszeiten für Projektart: " & mPrjStd.Bezeichnung & " für das Jahr: " & _Jahr.ToString & " vor.", "Abwesenheit-Jahresübersicht... ", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            Else
                SetHeader()
                CreateLegende()
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the title from year and name, then appends "alle" for filter 0 or the label of the
    ''' filtered project kind.
    ''' </summary>
    Private Sub SetHeader()
        Try
            txbHeader.Text = "Fehlzeiten-Jahresübersicht " & _Jahr.ToString & " für: " & _Name

            If _StdPrjIndex = 0 Then
                txbHeader.Text &= " (Projektarten: alle) "
            Else
                Dim mPrjStd = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = _StdPrjIndex)
                txbHeader.Text &= " (Projektart: " & mPrjStd.Bezeichnung & ")"
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Counts absence days per legend category and lists each category with at least one day,
    ''' followed by the total. When holidays are included, an uncounted holiday swatch follows.
    ''' </summary>
    Private Sub CreateLegende()
        Try
            ' The list is built only when empty, and Tage is added to and never reset, so the
            ' counts accumulate on this instance.
            If _ProjektFarben.Count = 0 Then _ProjektFarben = DefineProjektFarbe()

            For Each objDr In _DataSource
                ' Weekday with Sunday as the first day gives 1 for Sunday and 7 for Saturday, so
                ' only Monday-to-Friday rows are counted. Saturday rows still get an absence style
                ' in the calendar but add nothing here.
                If Not Weekday(objDr.Datum, FirstDayOfWeek.Sunday) = 7 And Not Weekday(objDr.Datum, FirstDayOfWeek.Sunday) = 1 Then
                    Dim mPrjFarbe = _ProjektFarben.Find(Function(fc) fc.StdPrjIndex = objDr.StdPrjIndex)
                    If Not IsNothing(mPrjFarbe) Then
                        mPrjFarbe.Tage += 1
                    Else
                        ' Any code without its own entry is counted under 9999 (Sonstige); this
                        ' relies on DefineProjektFarbe having added that entry.
                        Dim mPrjFarbeSonstige = _ProjektFarben.Find(Function(fc) fc.StdPrjIndex = 9999)
                        mPrjFarbeSonstige.Tage += 1
                    End If
                End If
            Next

            stpLegende.Children.Clear()
            Dim intGesamt As Integer = 0

            ' Example: 3 weekday rows with code 1000 and 2 with 1001 produce "Krankheit: 3 Tg.",
            ' "Urlaub: 2 Tg." and then "Gesamt: 5 Tg.". Categories with 0 days are left out of
            ' both the list and the total.
            For Each objDr In _ProjektFarben
                If objDr.Tage > 0 Then
                    Dim SolidColorBrush As Media.SolidColorBrush = objDr.PrjColor

                    ' The swatch uses the category brush at 0.6 opacity, while the label text uses
                    ' the same brush at full opacity.
                    Dim brdColors As New Border With {.Height = 20, .Width = 20, .VerticalAlignment = VerticalAlignment.Center, .HorizontalAlignment = HorizontalAlignment.Left, .Margin = New Thickness(10, 0, 0, 0), .Background = SolidColorBrush,
                                                  .CornerRadius = New CornerRadius(5, 5, 5, 5), .Opacity = 0.6}
                    stpLegende.Children.Add(brdColors)
                    Dim txbColorText As New TextBlock With {.Text = objDr.Bezeichnung & ": " & objDr.Tage.ToString & " Tg.", .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(5, 0, 0, 0), .Foreground = SolidColorBrush, .Opacity = 1}
                    stpLegende.Children.Add(txbColorText)
                    intGesamt += objDr.Tage
                End If
            Next

            Dim txbGesamt As New TextBlock With {.Text = "Gesamt: " & intGesamt.ToString & " Tg.", .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(10, 0, 0, 0), .Foreground = New Media.SolidColorBrush(Media.Colors.Black), .FontWeight = FontWeights.Bold}
            stpLegende.Children.Add(txbGesamt)

            ' This extra holiday swatch carries no day count and adds nothing to Gesamt.
            If _InklFeiertage Then

                Dim mPrjFarbeFeiertag = _ProjektFarben.Find(Function(fc) fc.StdPrjIndex = 8888)

                Dim brdColors As New Border With {.Height = 20, .Width = 20, .VerticalAlignment = VerticalAlignment.Center, .HorizontalAlignment = HorizontalAlignment.Left, .Margin = New Thickness(10, 0, 0, 0), .Background = mPrjFarbeFeiertag.PrjColor,
                                              .CornerRadius = New CornerRadius(5, 5, 5, 5), .Opacity = 0.6}
                stpLegende.Children.Add(brdColors)
                Dim txbColorText As New TextBlock With {.Text = mPrjFarbeFeiertag.Bezeichnung, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(5, 0, 0, 0), .Foreground = mPrjFarbeFeiertag.PrjColor, .Opacity = 1}
                stpLegende.Children.Add(txbColorText)

            End If

            txbDruckdatum.Text = String.Empty

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the fixed legend categories. Codes 1000 to 1003 match the cases
    ''' DayButtonStyleSelector distinguishes, 9999 collects every other code in CreateLegende, and
    ''' 8888 supplies the holiday swatch. On error it reports the exception and returns Nothing.
    ''' </summary>
    Public Shared Function DefineProjektFarbe() As List(Of ProjektFarbe)
        Try

            Dim objDataSource As New List(Of ProjektFarbe)

            With objDataSource
                Dim mPrjFarbeKrankheit As New ProjektFarbe With {.StdPrjIndex = "1000", .Bezeichnung = "Krankheit", .PrjColor = New Media.SolidColorBrush(Media.Colors.Red)}
                Dim mPrjFarbeUrlaub As New ProjektFarbe With {.StdPrjIndex = "1001", .Bezeichnung = "Urlaub", .PrjColor = New Media.SolidColorBrush(Media.Colors.DodgerBlue)}
                Dim mPrjFarbeUnentschuldigt As New ProjektFarbe With {.StdPrjIndex = "1002", .Bezeichnung = "Unentschuldigt", .PrjColor = New Media.SolidColorBrush(Media.Colors.MediumVioletRed)}
                Dim mPrjFarbeSchule As New ProjektFarbe With {.StdPrjIndex = "1003", .Bezeichnung = "Schule", .PrjColor = New Media.SolidColorBrush(Media.Colors.Green)}
                Dim mPrjFarbeSonstige As New ProjektFarbe With {.StdPrjIndex = "9999", .Bezeichnung = "Sonstige", .PrjColor = New Media.SolidColorBrush(Media.Colors.Brown)}
                Dim mPrjFarbeFeiertag As New ProjektFarbe With {.StdPrjIndex = "8888", .Bezeichnung = "Feiertage", .PrjColor = New Media.SolidColorBrush(Media.Colors.OrangeRed)}
                .Add(mPrjFarbeKrankheit)
                .Add(mPrjFarbeUrlaub)
                .Add(mPrjFarbeUnentschuldigt)
                .Add(mPrjFarbeSchule)
                .Add(mPrjFarbeSonstige)
                .Add(mPrjFarbeFeiertag)
            End With
            Return objDataSource

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' Shared access point for the rows; DayButtonStyleSelector reads it for each day button and
    ''' returns no style while it is Nothing.
    ''' </summary>
    Public Shared Property DataSource() As List(Of DataObjects.DataObjectAuswertungAbwesenheitJahresübersicht)
        Get
            Return _DataSource
        End Get
        Set(ByVal value As List(Of DataObjects.DataObjectAuswertungAbwesenheitJahresübersicht))
            _DataSource = value
        End Set
    End Property

    Public Property Nummer() As String
        Get
            Return _Nummer
        End Get
        Set(ByVal value As String)
            _Nummer = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property StdPrjIndex() As Integer
        Get
            Return _StdPrjIndex
        End Get
        Set(ByVal value As Integer)
            _StdPrjIndex = value
        End Set
    End Property
    Public Property Jahr() As Integer
        Get
            Return _Jahr
        End Get
        Set(ByVal value As Integer)
            _Jahr = value
        End Set
    End Property
    ''' <summary>
    ''' Shared holiday switch: when True, the style selector marks days found in
    ''' AppSettings.Feiertage before it checks absences.
    ''' </summary>
    Public Shared Property InklFeiertage() As Boolean
        Get
            Return _InklFeiertage
        End Get
        Set(ByVal value As Boolean)
            _InklFeiertage = value
        End Set
    End Property

#End Region

End Class
