Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Settings of the planner (WinPlaner) per company, stored by XPlanerEinstellungenRepository under DBName "XPLANER".
    ''' </summary>
    Public Class XPlanerEinstellungen
        Inherits EinstellungenBase

        Public Property BTBArbeitsfortschritteAnzeigen As Boolean
        Public Property BTBArbeitsnotizenAnzeigen As Boolean
        Public Property BTBProjektnotizenAnzeigen As Boolean
        Public Property BTBTätigkeitenAnzeigen As Boolean
        Public Property BTBVariante As Integer
        Public Property InAktivWochen As Integer
        Public Property TagesplanungAutoUploadToSelreVex As Boolean
        Public Property TagesplanungAutoUploadToOutlook As Boolean
        Public Property TagesplanungUploadZeitraumTage As Integer
        Public Property OutlookKalender As String = ""
        Public Property UrlaubsplanerMitarbStatusAnzeigen As Boolean
    End Class
End Namespace
