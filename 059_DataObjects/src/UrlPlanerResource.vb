' Telerik Resource extended with UrlaubInfoString, UrlaubSaldo and SaldoVisibility.
Imports System.Windows
Imports Telerik.Windows.Controls

Public Class UrlPlanerResource
    Inherits Resource

    Public Property UrlaubInfoString() As String

    Public Property UrlaubSaldo() As Double

    Public Property SaldoVisibility() As Visibility

End Class
