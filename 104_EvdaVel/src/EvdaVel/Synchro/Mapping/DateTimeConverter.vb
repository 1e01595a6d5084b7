Imports AutoMapper

Namespace EvdaVel.Synchro.Mapping
    ''' <summary>
    ''' Maps DateTime.MinValue, the default Date, to Nothing; any other value passes through (the same
    ''' converter as 067's WellaLia.Interop.Mapping.DateTimeConverter, which is not in the build).
    ''' </summary>
    Public Class DateTimeConverter
        Implements ITypeConverter(Of DateTime, DateTime?)

        Public Function Convert(source As Date, destination As Date?, context As ResolutionContext) As Date? Implements ITypeConverter(Of Date, Date?).Convert
            Return If(source <> Nothing, source, CType(Nothing, Date?))
        End Function
    End Class
End Namespace
