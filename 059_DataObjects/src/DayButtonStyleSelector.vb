' Chooses a style and a short label for each day button of the Telerik calendar in
' AuswertungFehlzeitenJahresübersicht. SelectStyle reads that window's Shared DataSource and
' InklFeiertage together with AppSettings.Feiertage, so the window must have loaded its rows
' before the calendar asks for styles. The seven style properties are plain settable values
' returned as they stand, and a Nothing property leaves the day unstyled.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.Calendar

Public Class DayButtonStyleSelector
    Inherits StyleSelector

    Public Property SpecialStyleSunday() As Style
        Get
            Return Me.m_SpecialStyleSunday
        End Get
        Set(value As Style)
            Me.m_SpecialStyleSunday = value
        End Set
    End Property
    Public Property SpecialStyleFeiertag() As Style
        Get
            Return Me.m_SpecialStyleFeiertag
        End Get
        Set(value As Style)
            Me.m_SpecialStyleFeiertag = value
        End Set
    End Property
    Public Property SpecialStyleKrankheit() As Style
        Get
            Return Me.m_SpecialStyleKrankheit
        End Get
        Set(value As Style)
            Me.m_SpecialStyleKrankheit = value
        End Set
    End Property
    Public Property SpecialStyleUrlaub() As Style
        Get
            Return Me.m_SpecialStyleUrlaub
        End Get
        Set(value As Style)
            Me.m_SpecialStyleUrlaub = value
        End Set
    End Property
    Public Property SpecialStyleUnentschuldigt() As Style
        Get
            Return Me.m_SpecialStyleUnentschuldigt
        End Get
        Set(value As Style)
            Me.m_SpecialStyleUnentschuldigt = value
        End Set
    End Property
    Public Property SpecialStyleSchule() As Style
        Get
            Return Me.m_SpecialStyleSchule
        End Get
        Set(value As Style)
            Me.m_SpecialStyleSchule = value
        End Set
    End Property
    Public Property SpecialStyleSonstige() As Style
        Get
            Return Me.m_SpecialStyleSonstige
        End Get
        Set(value As Style)
            Me.m_SpecialStyleSonstige = value
        End Set
    End Property
    Private m_SpecialStyleSunday As Style
    Private m_SpecialStyleFeiertag As Style
    Private m_SpecialStyleKrankheit As Style
    Private m_SpecialStyleUrlaub As Style
    Private m_SpecialStyleUnentschuldigt As Style
    Private m_SpecialStyleSchule As Style
    Private m_SpecialStyleSonstige As Style


    ''' <summary>
    ''' Precedence for day buttons runs Sunday first, then holiday when InklFeiertage is set, then
    ''' the absence code of the first row with exactly that date, else the base style. Example: a
    ''' Tuesday row with code 1001 that is not a holiday gets the text "URL" and SpecialStyleUrlaub.
    ''' A holiday falling on a Sunday gets only the Sunday style and no "FT".
    ''' </summary>
    Public Overloads Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        Try
            Dim _Button = TryCast(item, CalendarButtonContent)

            ' Without loaded rows no style is chosen at all, not even for Sundays.
            If IsNothing(AuswertungFehlzeitenJahresübersicht.DataSource) Then
                Return Nothing
            End If

            ' Items that are not CalendarButtonContent skip the whole block, and the function ends
            ' without a Return, which in VB yields Nothing.
            If Not _Button Is Nothing Then
                Dim mAuswertung = AuswertungFehlzeitenJahresübersicht.DataSource.Find(Function(fc) fc.Datum = _Button.Date)

                If _Button.ButtonType = CalendarButtonType.Day Then
                    ' DayOfWeek 0 is Sunday; Saturdays fall through to the holiday and absence
                    ' checks.
                    If _Button.Date.DayOfWeek = 0 Then
                        Return SpecialStyleSunday
                    Else
                        If AuswertungFehlzeitenJahresübersicht.InklFeiertage Then
                            If Not IsNothing(AppSettings.Feiertage.Find(Function(fc) fc.Datum = _Button.Date)) Then
                                ' The abbreviation is written onto the button content itself, not
                                ' only expressed through the returned style.
                                _Button.Text = "FT"
                                Return SpecialStyleFeiertag
                            End If
                        End If

                        If Not IsNothing(mAuswertung) Then
                            If _Button.ButtonType = CalendarButtonType.Day Then
                                Select Case mAuswertung.StdPrjIndex
                                    Case 1000
                                        _Button.Text = "KR"
                                        Return SpecialStyleKrankheit
                                    Case 1001
                                        _Button.Text = "URL"
                                        Return SpecialStyleUrlaub
                                    Case 1002
                                        _Button.Text = "UN"
                                        Return SpecialStyleUnentschuldigt
                                    Case 1003
                                        _Button.Text = "SCH"
                                        Return SpecialStyleSchule
                                    ' Any code other than 1000 to 1003 shows as "SO" with the
                                    ' Sonstige style, matching how CreateLegende counts unknown
                                    ' codes under 9999.
                                    Case Else
                                        _Button.Text = "SO"
                                        Return SpecialStyleSonstige
                                End Select
                            End If
                        End If
                    End If
                End If

                Return MyBase.SelectStyle(item, container)
            End If

        Catch ex As Exception
            ' Errors are reported to the user and the button receives no style.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try

    End Function

End Class
