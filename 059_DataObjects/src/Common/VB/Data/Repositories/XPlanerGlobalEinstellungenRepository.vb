' Reads and writes two XPlanerGlobal settings, Letzte_Firma and BilderAnzahlAnzeigen, through the
' base class's EinstRepo, with one stored Einstellung per property. The DataAccess passed to the
' constructor is exposed to the base class through the DA override, and DBName names the group the
' entries belong to. Update and Get both check the inherited PropertiesFilter, so a caller can
' limit either call to a subset of the properties. Errors come back as a message in the ByRef
' string rather than as exceptions.
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Same pattern as XPlanerEinstellungenRepository, for the entries under DBName
    ''' "XPlanerGlobal".
    ''' </summary>
    Public Class XPlanerGlobalEinstellungenRepository
        Inherits EinstellungenRepositoryBase(Of XPlanerGlobalEinstellungen)


        ''' <summary>
        ''' Set only by the constructor and read through DA.
        ''' </summary>
        Private _DA As DataAccess
        Protected Overrides ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Overrides ReadOnly Property DBName As String
            Get
                Return "XPlanerGlobal"
            End Get
        End Property

        Public Sub New(pDA As DataAccess)

            _DA = pDA

        End Sub

        ''' <summary>
        ''' An empty PropertiesFilter writes both settings. The first failure exits and leaves the
        ''' earlier write in place.
        ''' </summary>
        Public Overrides Sub Update(pEntity As XPlanerGlobalEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try

                ' The name from NameOf is both the filter key and the stored setting name, so
                ' renaming the property changes which stored entry is written.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerGlobalEinstellungen.Letzte_Firma)) Then
                    ' Letzte_Firma is saved with ComputerUser, BilderAnzahlAnzeigen with an empty
                    ' string, so the two are keyed differently on save.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerGlobalEinstellungen.Letzte_Firma), pEntity.Letzte_Firma.ToString(), ComputerUser, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerGlobalEinstellungen.BilderAnzahlAnzeigen)) Then
                    ' Boolean.ToString writes "True" or "False", which Get reads back with
                    ' Boolean.TryParse.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerGlobalEinstellungen.BilderAnzahlAnzeigen), pEntity.BilderAnzahlAnzeigen.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
            Catch ex As Exception
                ' Any exception becomes a message, so callers must check prefstrErrMsg rather than
                ' catch.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing with an empty prefstrErrMsg when neither setting is stored, and Nothing
        ''' with a message on error.
        ''' </summary>
        Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XPlanerGlobalEinstellungen
            prefstrErrMsg = ""

            Try
                ' The same liste variable, starting as Nothing, is passed to both EinstellungLaden
                ' calls.
                Dim liste As List(Of Entities.Einstellung) = Nothing
                ' Stays Nothing until a stored entry is found. If only one setting is stored, the
                ' other property keeps whatever a new XPlanerGlobalEinstellungen holds.
                Dim result As XPlanerGlobalEinstellungen = Nothing

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerGlobalEinstellungen.Letzte_Firma)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerGlobalEinstellungen.Letzte_Firma), pintBenuzterNr, prefstrErrMsg)
                    ' A load error discards anything already loaded, so the caller gets Nothing
                    ' rather than a partial result.
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerGlobalEinstellungen()
                        End If
                        ' OriginalEinstellungen keeps each loaded Einstellung next to the parsed
                        ' values.
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' An unparseable stored value loads as 0, so "abc" gives Letzte_Firma = 0.
                        Integer.TryParse(entityEinstellung.Wert, result.Letzte_Firma)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerGlobalEinstellungen.BilderAnzahlAnzeigen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerGlobalEinstellungen.BilderAnzahlAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerGlobalEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' An unparseable stored value loads as False.
                        Boolean.TryParse(entityEinstellung.Wert, result.BilderAnzahlAnzeigen)
                    End If
                End If

                ' Example: the filter holds only BilderAnzahlAnzeigen and "True" is stored. The
                ' result then has BilderAnzahlAnzeigen = True, one entry in OriginalEinstellungen,
                ' and Letzte_Firma is never loaded.
                Return result
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
                Return Nothing
            End Try

        End Function
    End Class

End Namespace
