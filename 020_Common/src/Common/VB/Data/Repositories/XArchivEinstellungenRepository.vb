' Maps XArchivEinstellungen onto two string settings, Stichtag and NurAnrufeMitNotizAnzeigen,
' which are saved and loaded through the inherited EinstRepo. In both directions, an empty
' PropertiesFilter means every setting is handled; otherwise only the settings named in it are.
' Dates are written and parsed with the fixed pattern dd.MM.yyyy so they round-trip, and booleans
' are stored as their True/False text.
Imports System.Collections.Generic
Imports System.Linq
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Globalization

Namespace Common.VB.Data.Repositories

    Public Class XArchivEinstellungenRepository
        Inherits EinstellungenRepositoryBase(Of XArchivEinstellungen)

        Private _DA As DataAccess

        Protected Overrides ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Overrides ReadOnly Property DBName As String
            Get
                Return "XARCHIV"
            End Get
        End Property

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' Saves the selected settings in turn and stops at the first one that leaves an error
        ''' message, so the later ones are not written. A Stichtag without a value is stored as an
        ''' empty string.
        ''' </summary>
        Public Overrides Sub Update(pEntity As XArchivEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Stichtag") Then
                    Dim strsichtag = If(pEntity.Stichtag.HasValue, pEntity.Stichtag.Value.ToString("dd.MM.yyyy"), String.Empty)
                    EinstRepo.EinstellungSpeichern("Stichtag", strsichtag, String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NurAnrufeMitNotizAnzeigen") Then
                    EinstRepo.EinstellungSpeichern("NurAnrufeMitNotizAnzeigen", pEntity.NurAnrufeMitNotizAnzeigen.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing with an empty message when none of the selected settings exists.
        ''' Otherwise it returns a new entity holding the parsed values and, in
        ''' OriginalEinstellungen, each setting that was loaded.
        ''' </summary>
        Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XArchivEinstellungen
            prefstrErrMsg = ""
            Try
                Dim lstEinstellungen As List(Of Einstellung) = Nothing
                Dim result As XArchivEinstellungen = Nothing

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Stichtag") Then
                    Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(lstEinstellungen, "Stichtag", pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    If Not IsNothing(einstellung) Then
                        If IsNothing(result) Then result = New XArchivEinstellungen()
                        result.OriginalEinstellungen.Add(einstellung)
                        Dim outDateTime As Date
                        ' A value that does not fit dd.MM.yyyy, including an empty one, leaves
                        ' Stichtag as the new entity holds it.
                        If DateTime.TryParseExact(einstellung.Wert, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, outDateTime) Then
                            result.Stichtag = outDateTime
                        End If
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NurAnrufeMitNotizAnzeigen") Then
                    Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(lstEinstellungen, "NurAnrufeMitNotizAnzeigen", pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    If Not IsNothing(einstellung) Then
                        If IsNothing(result) Then result = New XArchivEinstellungen()
                        result.OriginalEinstellungen.Add(einstellung)
                        ' Text other than True or False, in any letter case, makes TryParse write
                        ' False, so an unreadable value reads as False.
                        Boolean.TryParse(einstellung.Wert, result.NurAnrufeMitNotizAnzeigen)
                    End If
                End If

                Return result
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return Nothing
            End Try
        End Function

    End Class


End Namespace
