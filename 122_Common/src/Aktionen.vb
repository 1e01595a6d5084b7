''' <summary>
''' Gathers the action codes as string constants so callers compare against named values instead of
''' literals. Most codes are numeric strings, but two are words, and the numbers are neither
''' contiguous nor ordered; "0" is NotSet and "99" Invalid. Because these are Const, their values
''' are compiled into calling code, so changing one requires rebuilding those callers.
''' </summary>
Public Class Aktionen

    Public Const AktionDachAppProjektListe As String = "16"
    Public Const AktionDachAppStatusSetzen As String = "18"
    Public Const AktionDeleteRegKeyCode As String = "6"
    Public Const AktionDownloadBilder As String = "4"
    Public Const AktionDownloadDachAppProjekt As String = "17"
    Public Const AktionDownloadDokumente As String = "14"
    Public Const AktionDownloadZeitwerte As String = "8"
    Public Const AktionGetAdressInfo As String = "20"
    Public Const AktionGetDeviceList As String = "12"
    Public Const AktionInvalid As String = "99"
    Public Const AktionLohnarten As String = "10"
    Public Const AktionNotSet As String = "0"
    Public Const AktionStartPhotoAppNotifiyIcon As String = "21"
    Public Const AktionUploadDokumente As String = "9"
    Public Const AktionUploadKatalog As String = "15"
    Public Const AktionUploadLohnarten As String = "72"
    Public Const AktionUploadMitarbeiter As String = "71"
    Public Const AktionUploadProjekte As String = "2"
    Public Const AktionPerformUpdate As String = "PerformUpdate"
    Public Const AktionOpenWinMailProUI As String = "OpenWinMailProUI"

End Class
