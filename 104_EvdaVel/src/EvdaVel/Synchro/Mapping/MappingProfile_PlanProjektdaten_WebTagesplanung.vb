' Defines two-way AutoMapper conversions between planning records (PlanProjektdaten) and web
' day-plan objects (WebTagesplanung), enriching them from three lookup lists handed to the
' constructor. The constructor stores the lists, then Configure registers the maps. Each lookup
' lambda reads the stored lists every time a mapping runs, not once at setup. When no list entry
' matches, the lookup falls back to a freshly constructed default object, so mapping never fails
' for a missing entry.
Imports AutoMapper
Imports EvdaVel.Shared.Models


Namespace EvdaVel.Synchro.Mapping
  Public Class MappingProfile_PlanProjektdaten_WebTagesplanung
    Inherits Profile

#Region " Private Member "
    ''' <summary>
    ''' Held by reference, so later changes to the caller's lists show up in subsequent mappings.
    ''' </summary>
    Private _WebMitarbeiter As List(Of WebMitarbeiter)
    Private _WebProjekte As List(Of WebProjekt)
    Private _FahrzeugeMaschinen As List(Of Common.VB.Data.Entities.PlanFahrzeugeMaschinen)
#End Region

#Region " Constructors "
    ''' <summary>
    ''' With empty lists, every lookup misses and the enriched members get only the fallback
    ''' objects' default values.
    ''' </summary>
    Public Sub New()
      Me.New(New List(Of WebProjekt)(), New List(Of WebMitarbeiter)(), New List(Of Common.VB.Data.Entities.PlanFahrzeugeMaschinen)())
    End Sub

    ''' <summary>
    ''' The lists must not be Nothing, since FirstOrDefault on Nothing throws when a mapping runs.
    ''' </summary>
    Public Sub New(ByVal plisWebProjekte As List(Of WebProjekt), ByVal plisWebMitarbeiter As List(Of WebMitarbeiter), ByVal plisFahrzeugeMaschinen As List(Of Common.VB.Data.Entities.PlanFahrzeugeMaschinen))
      _WebProjekte = plisWebProjekte
      _WebMitarbeiter = plisWebMitarbeiter
      _FahrzeugeMaschinen = plisFahrzeugeMaschinen

      Configure()
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Project lookup needs both PrjNr and Reparatur to match. The vehicle forward map matches on
    ''' FM_Index, but the reverse matches on Bezeichnung, so where two vehicles share a Bezeichnung,
    ''' the first in list order wins.
    ''' </summary>
    Private Sub Configure()
      ' Nullable DateTime Konverter
      Me.CreateMap(Of DateTime, DateTime?)().ConvertUsing(New DateTimeConverter())


      ' Data Object auf Web Object
      Me.CreateMap(Of Common.VB.Data.Entities.PlanProjektdaten, WebTagesplanung)() _
        .ForMember(Function(dest) dest.KundeNr, Sub(opts) opts.MapFrom(Function(src) If(_WebProjekte.FirstOrDefault(Function(wp) String.Equals(wp.PrjNr, src.PrjNr) _
                                                                                                                    And wp.Reparatur = src.Reparatur), New WebProjekt()).KundeNr)) _
        .ForMember(Function(dest) dest.FirmenNr, Sub(opts) opts.MapFrom(Function(src) If(_WebProjekte.FirstOrDefault(Function(wp) String.Equals(wp.PrjNr, src.PrjNr) _
                                                                                                                     And wp.Reparatur = src.Reparatur), New WebProjekt()).FirmenNr)) _
        .ForMember(Function(dest) dest.ID_Projekt, Sub(opts) opts.MapFrom(Function(src) If(_WebProjekte.FirstOrDefault(Function(wp) String.Equals(wp.PrjNr, src.PrjNr) _
                                                                                                                       And wp.Reparatur = src.Reparatur), New WebProjekt()).ID_Projekt)) _
        .ForMember(Function(dest) dest.ID_Mitarbeiter, Sub(opts) opts.MapFrom(Function(src) If(_WebMitarbeiter.FirstOrDefault(Function(wm) String.Equals(wm.Nummer, src.Nummer)), New WebMitarbeiter()).ID_Mitarbeiter)) _
        .ForMember(Function(dest) dest.MitarbeiterNr, Sub(opts) opts.MapFrom(Function(src) src.Nummer)) _
        .ForMember(Function(dest) dest.KFZ_Bezeichnung, Sub(opts) opts.MapFrom(Function(src) If(_FahrzeugeMaschinen.FirstOrDefault(Function(fm) fm.FM_Index = src.FM_Index), New Common.VB.Data.Entities.PlanFahrzeugeMaschinen()).Bezeichnung))

      ' WebTagesplanung auf Data Object
      Me.CreateMap(Of WebTagesplanung, Common.VB.Data.Entities.PlanProjektdaten)() _
        .ForMember(Function(dest) dest.Nummer, Sub(opts) opts.MapFrom(Function(src) src.MitarbeiterNr)) _
        .ForMember(Function(dest) dest.FM_Index, Sub(opts) opts.MapFrom(Function(src) If(_FahrzeugeMaschinen.FirstOrDefault(Function(fm) String.Equals(fm.Bezeichnung, src.KFZ_Bezeichnung)), New Common.VB.Data.Entities.PlanFahrzeugeMaschinen()).FM_Index))

    End Sub
#End Region

  End Class
End Namespace
