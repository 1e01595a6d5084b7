Imports Common.VB.Data.Entities
Imports Telerik.Windows.Controls.ScheduleView

' Predicates of List.Find in Main (AddressOf linqdb.Event_…Find): each holds the value searched for.

''' <summary>
''' Finds the phase or work-order date that belongs to a selected appointment (matched by the appointment's Url).
''' </summary>
Public Class AppointmentSuche

    Public Property Appointment As IOccurrence

    Private ReadOnly Property Url As String
        Get
            Return TryCast(Appointment, Appointment)?.Url
        End Get
    End Property

    Public Function Event_ArbeitsauftragTerminFindBlock(pTermin As ArbAufTermin) As Boolean
        Return pTermin.ArbAufTerminGUID = Url
    End Function

    Public Function Event_BauphaseFind(pBauphase As Bauphase) As Boolean
        Return pBauphase.URL = Url
    End Function

End Class

''' <summary>
''' Finds the phase or work-order date of an appointment Url.
''' </summary>
Public Class AppointmentUrlSuche

    Public Property Url As String

    Public Function Event_ArbeitsauftragTerminFind(pTermin As ArbAufTermin) As Boolean
        Return pTermin.ArbAufTerminGUID = Url
    End Function

    Public Function Event_BauphaseFindZuordnung(pBauphase As Bauphase) As Boolean
        Return pBauphase.URL = Url
    End Function

    Public Function Event_BauphaseFindArbZeit(pBauphase As Bauphase) As Boolean
        Return pBauphase.URL = Url
    End Function

End Class

''' <summary>
''' Finds a work order by its GUID.
''' </summary>
Public Class ArbeitsauftragSuche

    Public Property ArbeitsauftragGUID As String

    Public Function Event_ArbeitsauftragFind(pArbAuf As ViewModels.ArbeitsauftragViewModel) As Boolean
        Return pArbAuf.ArbeitsauftragGUID = ArbeitsauftragGUID
    End Function

End Class

''' <summary>
''' Finds a project of the selection by its number.
''' </summary>
Public Class ProjektAuswahlSuche

    Public Property PrjNr As String

    Public Function Event_ProjektAuswahlFind(pProjekt As DataObjects.ProjektAuswahl) As Boolean
        Return pProjekt.PrjNr = PrjNr
    End Function

End Class

''' <summary>
''' Finds the employee of a Plan_ProjektDaten row (column Nummer).
''' </summary>
Public Class MitarbeiterRowSuche

    Public Property Row As DataRow

    Public Function Event_MitarbeiterFind(pMitarbeiter As DataObjects.Mitarbeiter) As Boolean
        Return pMitarbeiter.Nummer = Row("Nummer").ToString
    End Function

End Class

''' <summary>
''' Finds an employee by number in a list.
''' </summary>
Public Class MitarbeiterSuche

    Public Property Mitarbeiter As DataObjects.Mitarbeiter

    Public Function Event_MitarbeiterFind(pMitarbeiter As DataObjects.Mitarbeiter) As Boolean
        Return pMitarbeiter.Nummer = Mitarbeiter.Nummer
    End Function

End Class
