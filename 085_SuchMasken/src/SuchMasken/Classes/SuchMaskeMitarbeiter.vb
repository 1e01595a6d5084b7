' Opens an employee search dialog set up from the caller's flags and returns the numbers of the
' chosen employees as one semicolon-separated string. The search method builds per-user database
' settings and a view model, loads its items, sets the starting search term, then passes it to the
' base class's dialog routine. Errors from that routine or from any exception go into _LastError
' and give an empty string. The settings class holds database and theme values and is passed to
' the base constructor.
Imports Common.VB.Classes
Imports Common.VB.DB

Namespace SuchMasken.Classes
    Public Class SuchMaskeMitarbeiter
        Inherits SuchMaskeBase
        Public Sub New(pEinstellungen As SuchMaskenEinstellungen)
            MyBase.New(pEinstellungen)
        End Sub
        Public Function MitarbeiterSuche(penuSettingsDB As EnumSettingsDB, pstrTitle As String, pbolMutliSelection As Boolean,
                                         pstrSuchbegriff As String, pstrInfotext As String, pintBenutzerNr As Integer, pbolDirektAnzeigen As Boolean,
                                         Optional pintHwndParent As Integer = 0) As String
            ' Clears any earlier error so the check after the dialog only sees errors from this
            ' call.
            _LastError = ""
            Try
                Dim lobjUserdbsettings As New UserDBSettings(DA, GetDBName(penuSettingsDB), ComputerUser)

                Dim lobjmitarbeiterSucheViewmodel As New ViewModels.MitarbeiterSucheViewModel(DA, lobjUserdbsettings, "SuchModul_MitarbeiterSuchen")
                With lobjmitarbeiterSucheViewmodel
                    .FindListVM.DisplayGrouping = True
                    .FindListVM.DisplayHighlighting = True
                    .FindListVM.HighlightingEnabled = True
                    .FindListVM.SearchAsYouType = True
                    .FindListVM.Title = pstrTitle
                    ' Multi-selection also turns on the clipboard button; single selection turns
                    ' it off.
                    .FindListVM.SelectionMode = If(pbolMutliSelection, System.Windows.Controls.SelectionMode.Extended, System.Windows.Controls.SelectionMode.Single)
                    .ExtraButtonsVM.ZwischenablageErlaubt = pbolMutliSelection

                    .LoadItems()
                End With


                If Not String.IsNullOrEmpty(pstrSuchbegriff) Then
                    lobjmitarbeiterSucheViewmodel.FindListVM.SearchTerm = pstrSuchbegriff
                Else
                    ' With no search term, pbolDirektAnzeigen chooses an empty string over
                    ' Nothing; the view model decides what each one means.
                    lobjmitarbeiterSucheViewmodel.FindListVM.SearchTerm = If(pbolDirektAnzeigen, String.Empty, Nothing)
                End If
                Dim llstResults = ShowSuchMaske(pintHwndParent, lobjmitarbeiterSucheViewmodel, pstrInfotext, Einstellungen.TelerikTheme, pintBenutzerNr, _LastError)
                If Not String.IsNullOrEmpty(_LastError) Then
                    Return String.Empty
                End If
                ' Only Mitarbeiter results count, and repeated numbers are dropped, so picking
                ' employees 7, 7 and 12 returns "7;12".
                Dim llstMitarbeiter = llstResults.OfType(Of Mitarbeiter).ToList()
                Dim llstUpns = llstMitarbeiter.Select(Function(m) m.Nummer).ToList()
                llstUpns = llstUpns.Distinct().ToList()
                MitarbeiterSuche = String.Join(";", llstUpns)
            Catch ex As Exception
                ' An empty string is returned both here and when nothing is selected, so callers
                ' must check _LastError to tell the two apart.
                _LastError = ErrorHelper.GetErrMsg(ex, True)
                Return String.Empty
            End Try
        End Function
    End Class

    Public Class SuchMaskenEinstellungen
        Public Property DatabasePath As String
        Public Property FirmenNr As Integer
        Public Property SQLPassword As String
        Public Property SQLServer As String
        Public Property SQLUser As String
        Public Property TelerikTheme As String
    End Class
End Namespace
