' Chooses a color for a project position from two bound values. The first is a string whose first
' character encodes the position type, and the second is a PositionsFarben object that supplies
' the color for each EnumPositionArt value. Black is returned when either input has the wrong
' type, when the string is empty, or when its first character is not a defined enum value.
' ConvertBack is not supported.
Imports ProjektAssistent.ViewModels
Imports MeldaRo.Entities
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
    Public Class PosTypeToColorConverter
        Implements IMultiValueConverter
        Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
            Dim oRetval As Object = System.Windows.Media.Colors.Black
            If TypeOf values(0) Is String Then
                If TypeOf values(1) Is Classes.PositionsFarben Then
                    Dim posArtString As String
                    Dim posArtInt As Integer
                    Dim posArt As ProjektPosition.EnumPositionArt
                    Dim posfarben As Classes.PositionsFarben
                    posArtString = CType(values(0), String)
                    posfarben = CType(values(1), Classes.PositionsFarben)
                    If Not String.IsNullOrEmpty(posArtString) Then
                        ' The character code of the first character serves as the enum value. For
                        ' example, a string starting with "A" gives 65, and a color is looked up
                        ' only if 65 is defined in EnumPositionArt; otherwise the default black
                        ' stays.
                        posArtInt = Asc(posArtString(0))
                        If [Enum].IsDefined(GetType(ProjektPosition.EnumPositionArt), posArtInt) Then
                            posArt = CType(posArtInt, ProjektPosition.EnumPositionArt)
                            oRetval = posfarben.GetPosArtFarbe(posArt)
                        End If
                    End If
                End If
            End If
            Return oRetval
        End Function

        Public Function ConvertBack(ByVal values As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
