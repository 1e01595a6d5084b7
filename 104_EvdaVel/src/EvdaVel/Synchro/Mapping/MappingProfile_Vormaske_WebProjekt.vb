' Defines AutoMapper rules that convert project records between the Vormaske types and the
' WebProjekt model, in both directions. The constructor stores an import date, a customer number
' and a company number, then registers every map in one call to Configure. Synchronizable wrapper
' types are converted by passing the source's Entity to the target's constructor and also mapping
' it onto the target's Entity member. The IVormaske and WebProjekt maps hold the field pairs both
' record kinds share, and the PrjVormaske and RepVormaske maps inherit them through IncludeBase.
' Only the maps into WebProjekt stamp the three stored values onto the new object.
Imports Codex.ModelMapping
Imports EvdaVel.Synchro.Synchronization
Imports Common.VB.Data.Entities
Imports AutoMapper
Imports EvdaVel.Synchro.Synchronization.Synchronizables
Imports EvdaVel.Shared.Models

Namespace EvdaVel.Synchro.Mapping
''' <summary>
''' Each instance carries its own import context, so a mapper built from one instance gives every
''' WebProjekt it creates from a PrjVormaske or RepVormaske the same import date, customer number
''' and company number.
''' </summary>
Public Class MappingProfile_Vormaske_WebProjekt
	Inherits Profile
	''' <summary>
	''' Copied into WebProjekt.KundeNr when a new WebProjekt is constructed; this is kept apart from
	''' KundeNr2, which is filled from the source record's KundenNr.
	''' </summary>
	Private _CodexKundenNr As String
	''' <summary>
	''' Written to WebProjekt.FirmenNr by the same construction step, and 0 when the parameterless
	''' constructor was used.
	''' </summary>
	Private _FirmenNr As Integer
	''' <summary>
	''' Nullable so a profile can be built without an import date, in which case Nothing is placed
	''' in WebProjekt.ImportDatum.
	''' </summary>
	Private _ImportDatum As DateTime?
	''' <summary>
	''' The fields are assigned before Configure runs, and the ConstructUsing lambdas read them each
	''' time a WebProjekt is built rather than when the maps are registered, so mapped objects
	''' reflect the values passed here.
	''' </summary>
	Public Sub New(ByVal pdatImportDatum As DateTime?, ByVal pstrCodexKundenNr As String, ByVal pintFirmenNr As Integer)
		MyBase.New()
		_ImportDatum = pdatImportDatum
		_CodexKundenNr = pstrCodexKundenNr
		_FirmenNr = pintFirmenNr
		Configure()
	End Sub

	''' <summary>
	''' Delegates with an empty customer number, company 0 and no import date, so every WebProjekt
	''' built through such a profile carries those values.
	''' </summary>
	Public Sub New()
		Me.New(Nothing, "", 0)
	End Sub

	''' <summary>
	''' The DateTime converter is applied wherever a member pair in these maps goes from DateTime to
	''' DateTime?. The IncludeBase calls further down need the IVormaske and WebProjekt maps to be
	''' registered in the same configuration. Name1 is read from HName1VornameVorNachname, but the
	''' reverse map writes HName1, so a round trip goes through two different members.
	''' </summary>
	Private Sub Configure()
		'-- Datetime -> DateTime?
		CreateMap(Of DateTime, DateTime?)().ConvertUsing(New DateTimeConverter)

		'-- SynchronizablePrjVormaske -> SynchronizableWebProjekt
		CreateMap(Of SynchronizablePrjVormaske, SynchronizableWebProjekt)() _
			.ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
			.ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))
		' The name "pEntity" must match the target constructor's parameter name, because
		' AutoMapper binds constructor parameters by name; renaming that parameter breaks this map
		' and the other three wrapper maps.
		CreateMap(Of SynchronizableWebProjekt, SynchronizablePrjVormaske)() _
			.ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
			.ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))

		'-- SynchronizableRepVormaske -> SynchronizableWebProjekt
		CreateMap(Of SynchronizableRepVormaske, SynchronizableWebProjekt)() _
			.ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
			.ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))
		' The RepVormaske maps further down add nothing beyond the inherited IVormaske pairs. The
		' PrjVormaske maps additionally carry LKZ, IsMaster, Telefon2, Mobil1, Mobil2 and EMail.
		' In the reverse direction they copy PrjNr into both PrjRepNr and PrjNr2.
		CreateMap(Of SynchronizableWebProjekt, SynchronizableRepVormaske)() _
			.ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
			.ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))

		'-- IVormaske  -> WebProjekt
		CreateMap(Of IVormaske, WebProjekt)() _
			.ForMember(Function(dest) dest.PrjNr, Sub(opt) opt.MapFrom(Function(src) src.PrjRepNr)) _
			.ForMember(Function(dest) dest.Suchbegriff, Sub(opt) opt.MapFrom(Function(src) src.Suchbegriff)) _
			.ForMember(Function(dest) dest.KundeNr2, Sub(opt) opt.MapFrom(Function(src) src.KundenNr)) _
			.ForMember(Function(dest) dest.Reparatur, Sub(opt) opt.MapFrom(Function(src) src.IstReparatur)) _
			.ForMember(Function(dest) dest.PLZ, Sub(opt) opt.MapFrom(Function(src) src.HPLZ)) _
			.ForMember(Function(dest) dest.Strasse, Sub(opt) opt.MapFrom(Function(src) src.HStraße)) _
			.ForMember(Function(dest) dest.Ort, Sub(opt) opt.MapFrom(Function(src) src.HOrt)) _
			.ForMember(Function(dest) dest.BearbeitetAm, Sub(opt) opt.MapFrom(Function(src) src.BDatum)) _
			.ForMember(Function(dest) dest.ErstelltAm, Sub(opt) opt.MapFrom(Function(src) src.EDatum)) _
			.ForMember(Function(dest) dest.BearbeitetVon, Sub(opt) opt.MapFrom(Function(src) src.BName)) _
			.ForMember(Function(dest) dest.ErstelltVon, Sub(opt) opt.MapFrom(Function(src) src.EName)) _
			.ForMember(Function(dest) dest.Name1, Sub(opt) opt.MapFrom(Function(src) src.HName1VornameVorNachname)) _
			.ForMember(Function(dest) dest.Name2, Sub(opt) opt.MapFrom(Function(src) src.HName2)) _
			.ForMember(Function(dest) dest.Name3, Sub(opt) opt.MapFrom(Function(src) src.HName3)) _
			.ForMember(Function(dest) dest.Name4, Sub(opt) opt.MapFrom(Function(src) src.HName4)) _
			.ForMember(Function(dest) dest.Telefon1, Sub(opt) opt.MapFrom(Function(src) src.HTelefon1)) _
			.ForMember(Function(dest) dest.BauNr, Sub(opt) opt.MapFrom(Function(src) src.BNr)) _
			.ForMember(Function(dest) dest.BauAdresse, Sub(opt) opt.MapFrom(Function(src) src.BAdresseOhneTel)) _
			.ForMember(Function(dest) dest.BauTelefon, Sub(opt) opt.MapFrom(Function(src) src.BTelefon))

		'-- WebProjekt -> IVormaske
		CreateMap(Of WebProjekt, IVormaske) _
		.ForMember(Function(dest) dest.PrjRepNr, Sub(opt) opt.MapFrom(Function(src) src.PrjNr)) _
		.ForMember(Function(dest) dest.Suchbegriff, Sub(opt) opt.MapFrom(Function(src) src.Suchbegriff)) _
		.ForMember(Function(dest) dest.KundenNr, Sub(opt) opt.MapFrom(Function(src) src.KundeNr2)) _
		.ForMember(Function(dest) dest.IstReparatur, Sub(opt) opt.MapFrom(Function(src) src.Reparatur)) _
		.ForMember(Function(dest) dest.HPLZ, Sub(opt) opt.MapFrom(Function(src) src.PLZ)) _
		.ForMember(Function(dest) dest.HStraße, Sub(opt) opt.MapFrom(Function(src) src.Strasse)) _
		.ForMember(Function(dest) dest.HOrt, Sub(opt) opt.MapFrom(Function(src) src.Ort)) _
		.ForMember(Function(dest) dest.BDatum, Sub(opt) opt.MapFrom(Function(src) src.BearbeitetAm)) _
		.ForMember(Function(dest) dest.EDatum, Sub(opt) opt.MapFrom(Function(src) src.ErstelltAm)) _
		.ForMember(Function(dest) dest.BName, Sub(opt) opt.MapFrom(Function(src) src.BearbeitetVon)) _
		.ForMember(Function(dest) dest.EName, Sub(opt) opt.MapFrom(Function(src) src.ErstelltVon)) _
		.ForMember(Function(dest) dest.HName1, Sub(opt) opt.MapFrom(Function(src) src.Name1)) _
		.ForMember(Function(dest) dest.HName2, Sub(opt) opt.MapFrom(Function(src) src.Name2)) _
		.ForMember(Function(dest) dest.HName3, Sub(opt) opt.MapFrom(Function(src) src.Name3)) _
		.ForMember(Function(dest) dest.HName4, Sub(opt) opt.MapFrom(Function(src) src.Name4)) _
		.ForMember(Function(dest) dest.HTelefon1, Sub(opt) opt.MapFrom(Function(src) src.Telefon1)) _
		.ForMember(Function(dest) dest.BNr, Sub(opt) opt.MapFrom(Function(src) src.BauNr)) _
		.ForMember(Function(dest) dest.BAdresseOhneTel, Sub(opt) opt.MapFrom(Function(src) src.BauAdresse)) _
		.ForMember(Function(dest) dest.BTelefon, Sub(opt) opt.MapFrom(Function(src) src.BauTelefon))

		'-- PrjVormaske -> WebProjekt
		CreateMap(Of PrjVormaske, WebProjekt).IncludeBase(Of IVormaske, WebProjekt) _
			.ConstructUsing(Function(src) New WebProjekt With {.ImportDatum = _ImportDatum, .KundeNr = _CodexKundenNr, .FirmenNr = _FirmenNr}) _
			.ForMember(Function(dest) dest.LKZ, Sub(opt) opt.MapFrom(Function(src) src.HNKZ)) _
			.ForMember(Function(dest) dest.IsMaster, Sub(opt) opt.MapFrom(Function(src) src.Musterprojekt)) _
			.ForMember(Function(dest) dest.Telefon2, Sub(opt) opt.MapFrom(Function(src) src.HTelefon2)) _
			.ForMember(Function(dest) dest.Mobil1, Sub(opt) opt.MapFrom(Function(src) src.HMobil)) _
			.ForMember(Function(dest) dest.Mobil2, Sub(opt) opt.MapFrom(Function(src) src.HMobil2)) _
			.ForMember(Function(dest) dest.EMail, Sub(opt) opt.MapFrom(Function(src) src.HEMail))

		'-- WebProjekt -> PrjVormaske
		CreateMap(Of WebProjekt, PrjVormaske).IncludeBase(Of WebProjekt, IVormaske)() _
			.ForMember(Function(dest) dest.HNKZ, Sub(opt) opt.MapFrom(Function(src) src.LKZ)) _
			.ForMember(Function(dest) dest.Musterprojekt, Sub(opt) opt.MapFrom(Function(src) src.IsMaster)) _
			.ForMember(Function(dest) dest.PrjNr2, Sub(opt) opt.MapFrom(Function(src) src.PrjNr)) _
			.ForMember(Function(dest) dest.HTelefon2, Sub(opt) opt.MapFrom(Function(src) src.Telefon2)) _
			.ForMember(Function(dest) dest.HMobil, Sub(opt) opt.MapFrom(Function(src) src.Mobil1)) _
			.ForMember(Function(dest) dest.HMobil2, Sub(opt) opt.MapFrom(Function(src) src.Mobil2)) _
			.ForMember(Function(dest) dest.HEMail, Sub(opt) opt.MapFrom(Function(src) src.EMail))

		'-- RepVormaske -> WebProjekt
		CreateMap(Of RepVormaske, WebProjekt).IncludeBase(Of IVormaske, WebProjekt) _
																	.ConstructUsing(Function(src) New WebProjekt With {.ImportDatum = _ImportDatum, .KundeNr = _CodexKundenNr, .FirmenNr = _FirmenNr})
		'-- WebProjekt -> RepVormaske
		CreateMap(Of WebProjekt, RepVormaske).IncludeBase(Of WebProjekt, IVormaske)()

  End Sub
End Class
End Namespace
