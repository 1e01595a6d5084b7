' Turns a TitelViewModel into a new ProjektPositionViewModel that wraps a fresh ProjektPosition
' with the title assigned. The typed Convert overload does the work. The IValueConverter Convert
' checks the value's type and delegates to it, and ConvertBack is not supported.
Imports ProjektAssistent.ViewModels
Imports System.Windows.Data
Imports MeldaRo.Entities

Namespace Converters
    Public Class TitelViewModelToProjektPositionViewModelConverter
        Implements IValueConverter
        Public Function Convert(pTitelVM As TitelViewModel) As ProjektPositionViewModel
            Dim oRetval As ProjektPositionViewModel = Nothing
            ' A Nothing title gives Nothing rather than an empty position.
            If IsNothing(pTitelVM) Then
                Return oRetval
            End If
            Dim posVM As New ProjektPositionViewModel(New ProjektPosition)
            posVM.Model.TitelZuweisen(pTitelVM.Model)
            ' No quantities come from the title: SollMenge and IstMenge are both set to zero,
            ' whereas the ArtikelViewModel and LeistungViewModel converters copy theirs.
            posVM.Model.SollMenge = 0.0
            posVM.Model.IstMenge = 0.0
            oRetval = posVM
            Return oRetval
        End Function

        Public Function Convert(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Dim retVal As Object = Nothing
            ' Any value that is not a TitelViewModel, including Nothing, yields Nothing;
            ' targetType, parameter and culture are ignored.
            If Not TypeOf value Is TitelViewModel Then
                Return retVal
            End If

            Dim pTitelVM = DirectCast(value, TitelViewModel)
            retVal = Convert(pTitelVM)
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
