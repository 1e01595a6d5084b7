' Turns a LeistungViewModel into a new ProjektPositionViewModel that wraps a fresh
' ProjektPosition, with the LeistungViewModel's model assigned and its SollMenge and IstMenge
' copied. The typed Convert overload does the work. The IValueConverter Convert only checks the
' value's type and delegates to it, and ConvertBack is not supported.
Imports ProjektAssistent.ViewModels
Imports System.Windows.Data
Imports MeldaRo.Entities

Namespace Converters
    Public Class LeistungViewModelToProjektPositionViewModelConverter
        Implements IValueConverter
        Public Function Convert(pLeistungVM As LeistungViewModel) As ProjektPositionViewModel
            Dim oRetval As ProjektPositionViewModel = Nothing
            ' A Nothing input gives Nothing rather than an empty position.
            If IsNothing(pLeistungVM) Then
                Return oRetval
            End If
            Dim posVM As New ProjektPositionViewModel(New ProjektPosition)
            posVM.Model.LeistungZuweisen(pLeistungVM.Model)
            posVM.Model.SollMenge = pLeistungVM.SollMenge
            posVM.Model.IstMenge = pLeistungVM.IstMenge
            oRetval = posVM
            Return oRetval
        End Function

        Public Function Convert(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Dim retVal As Object = Nothing
            ' Any value that is not a LeistungViewModel, including Nothing, yields Nothing;
            ' targetType, parameter and culture are ignored.
            If Not TypeOf value Is LeistungViewModel Then
                Return retVal
            End If

            Dim pLeistungVM = DirectCast(value, LeistungViewModel)
            retVal = Convert(pLeistungVM)
            Return retVal
        End Function

        Public Function ConvertBack(value As Object,
                                    targetType As Type,
                                    parameter As Object,
                                    culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
