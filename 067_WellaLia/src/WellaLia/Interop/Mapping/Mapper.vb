' Sets up one shared AutoMapper mapper that copies objects between the WellaLia service classes
' and their interop counterparts. MappingProfile registers the type pairs, Mapper builds the
' mapper from that profile on first use, and DateTimeConverter controls how Date values become
' nullable dates.
Imports Common.VB.Classes
Imports AutoMapper

Namespace WellaLia.Interop.Mapping

    Public Class DateTimeConverter
        Implements ITypeConverter(Of DateTime, DateTime?)

        Public Function Convert(source As Date, destination As Date?, context As ResolutionContext) As Date? Implements ITypeConverter(Of Date, Date?).Convert
            ' Nothing for a Date is its default value, DateTime.MinValue, so that one value
            ' becomes a null Date? and every other date passes through unchanged.
            If source <> Nothing Then
                Return source
            Else
                Return Nothing
            End If
        End Function

    End Class

    Public Class Mapper

        Private Shared _Instance As IMapper = Nothing
        ''' <summary>
        ''' The mapper is built on first access and then reused, so profile changes only take effect
        ''' when the process restarts.
        ''' </summary>
        Public Shared ReadOnly Property Instance As IMapper
            Get
                If IsNothing(_Instance) Then
                    _Instance = New MapperConfiguration(Sub(cfg)
                                                            cfg.AddProfile(Of MappingProfile)()
                                                        End Sub).CreateMapper()
                End If

                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' The private constructor allows access only through the shared Instance.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

    Public Class MappingProfile
		Inherits Profile

		Public Sub New()
			' Each type pair is registered in both directions; the list mappings in
			' WellaLiaInterop depend on these element maps.
			CreateMap(Of Date, Date?).ConvertUsing(New DateTimeConverter())
            ' Artikel maps only from the service class to the interop class, which is the one
            ' direction GetArtikel needs.
            CreateMap(Of Global.WellaLia.Classes.Artikel, Classes.Artikel)()
            CreateMap(Of Global.WellaLia.Classes.ArtikelMenge, Classes.ArtikelMenge)()
            CreateMap(Of Classes.ArtikelMenge, Global.WellaLia.Classes.ArtikelMenge)()
            CreateMap(Of Global.WellaLia.Classes.ArtikelPreis, Classes.ArtikelPreis)()
            CreateMap(Of Classes.ArtikelPreis, Global.WellaLia.Classes.ArtikelPreis)()
        End Sub

    End Class

End Namespace
