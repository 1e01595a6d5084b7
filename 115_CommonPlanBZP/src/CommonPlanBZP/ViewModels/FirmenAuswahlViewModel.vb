Imports Common.VB.Data.Entities

Namespace CommonPlanBZP.ViewModels
Public Class FirmenAuswahlViewModel

    Private _Firma As VelvelorFirma

    ''' <summary>
    ''' Das Firmen-Entity vom Typ VelvelorFirma, welches im Framework erstellt wurde
    ''' </summary>
    Public ReadOnly Property Firma As VelvelorFirma
        Get
            Return _Firma
        End Get
    End Property

    ''' <summary>
    ''' Erstellt ein neue Instanz des FirmenAuswahl-View-Models
    ''' </summary>
    ''' <param name="pFirma">Das zugrunde liegende DTO-Entity der Firma</param>
    Public Sub New(pFirma As VelvelorFirma)

        ' pFirma is not checked. If it is Nothing, DisplayName throws when read.
        _Firma = pFirma

    End Sub

    Public ReadOnly Property DisplayName As String
        Get
            ' RecordNr is padded to at least three digits, so name "X" with RecordNr 7 shows "X
            ' (007)". Longer numbers are not cut.
            Return Firma.Firmenname & " (" & Firma.RecordNr.ToString("000") & ")"
        End Get
    End Property

End Class
End Namespace
