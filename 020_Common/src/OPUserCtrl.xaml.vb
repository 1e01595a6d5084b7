' Code-behind for a user control that holds the grid radgrdOP, whose load handlers are empty,
' together with OPInfo, a plain property holder. The constructor only sets the display language.
Imports Common.Metro.Ctrl
Imports Telerik.Windows.Controls

Public Class OPUserCtrl

    Public Enum Status
        Offen
        FälligMahnbar

    End Enum

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
    End Sub

    Private Sub radgrdOP_DataLoading(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewDataLoadingEventArgs) Handles radgrdOP.DataLoading

    End Sub

    Private Sub radgrdOP_DataLoaded(sender As Object, e As EventArgs) Handles radgrdOP.DataLoaded

    End Sub
End Class

#Region "OPInfo"""
Public Class OPInfo
    Public Property RechnungsNr As String
    Public Property Datum As DateTime
    Public Property Betrag As Double
    Public Property Skontofrist As DateTime
    Public Property Skonto As Double
    Public Property Fällig As DateTime
    Public Property Buchungsart As String
    Public Property Status As Integer
End Class
#End Region
