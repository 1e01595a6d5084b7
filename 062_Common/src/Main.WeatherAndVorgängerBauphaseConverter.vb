' Loads a weather forecast for the company's postal code and passes it to the main window's
' display. It also provides a converter that turns a Bauphase into a flag telling whether a
' predecessor phase number is set. WetterLadenAsync needs AppSettings.FirmenAdresse and
' AppSettings.WeatherService to be set; failures inside its Try are shown to the user and logged
' rather than rethrown.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Partial Public Class Main
    Inherits Window

    Private Async Function WetterLadenAsync() As Task

        Try

            ' A missing address is turned into an exception so that it takes the same
            ' report-and-log path as service errors.
            If IsNothing(AppSettings.FirmenAdresse) Then Throw New InvalidOperationException("Die Firmen-Adresse wurde nicht initialisiert.")
            Dim Wetter As New WetterInfos

            ' Without a PLZ no service call is made, but UIAktualisierenWetter still runs and
            ' receives an empty list.
            If Not String.IsNullOrEmpty(AppSettings.FirmenAdresse.PLZ) Then

                Dim Nationalitätskennzeichen = If(String.IsNullOrEmpty(AppSettings.FirmenAdresse.NKZ), "D", AppSettings.FirmenAdresse.NKZ)

                Dim WetterListe = Await AppSettings.WeatherService.GetWeatherForecastAsync(AppSettings.FirmenAdresse.PLZ, Nationalitätskennzeichen)

                ' One entry a day, shown by UIAktualisierenWetter from Liste.
                WetterListe.ForEach(Sub(item) Wetter.Liste.Add(New WetterInfo(item)))

            Else
                Logging.Logger.WriteEntry("Die Wetter-Daten konnten nicht geladen werden, weil keine PLZ in der Firmen-Adresse angegeben wurde.", TraceEventType.Warning, "")
            End If

            UIAktualisierenWetter(Wetter)

        Catch ex As Exception
            Dim strErrMessage As String = "Fehler beim Laden der Wetterdaten"
            Dim strErrDetails As String = strErrMessage & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False)
            ShowMsg(strErrMessage, "Fehlermeldung", strErrDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Logging.Logger.WriteEntry(strErrDetails, TraceEventType.Error, "")
        End Try

        Return

    End Function

End Class

Public Class VorgängerBauphaseConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim tmpBP As CommonPlanBZP.DataObjects.Bauphase = TryCast(value, CommonPlanBZP.DataObjects.Bauphase)

        If Not IsNothing(tmpBP) Then
            ' True for any positive predecessor number and False for 0 or negative values; a null
            ' or non-Bauphase value yields Nothing.
            Return tmpBP.VorgängerBauphase > 0
        End If
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' The converter is one-way only; a TwoWay binding would throw here when writing back.
        Throw New NotSupportedException()
    End Function
End Class
