' Reads and writes one XPlanerEinstellungen object as a set of separate named settings, each held
' as a string value through the EinstRepo helper of EinstellungenRepositoryBase. Update turns each
' property into text and saves it under its own name. Get loads each name back, parses the text
' into the matching property and records every loaded row on the entity. PropertiesFilter is
' shared by both methods: when it is empty every setting is handled, otherwise only the listed
' names are. Errors are reported through the ByRef message string rather than by exceptions, so
' callers must check that string after each call.
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Concrete settings repository for the XPLANER group; the base class supplies EinstRepo,
    ''' PropertiesFilter and ComputerUser, and this class only maps properties to setting names and
    ''' value strings.
    ''' </summary>
    Public Class XPlanerEinstellungenRepository
        Inherits EinstellungenRepositoryBase(Of XPlanerEinstellungen)


        ''' <summary>
        ''' Set once by the constructor and exposed through the DA override.
        ''' </summary>
        Private _DA As DataAccess
        Protected Overrides ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Fixed name returned to the base class for this settings group; changing it changes which
        ''' stored group this repository addresses.
        ''' </summary>
        Public Overrides ReadOnly Property DBName As String
            Get
                Return "XPLANER"
            End Get
        End Property

        ''' <summary>
        ''' The DataAccess passed here is stored as given and handed out by the DA property.
        ''' </summary>
        Public Sub New(pDA As DataAccess)

            _DA = pDA

        End Sub


        ''' <summary>
        ''' Saves the selected properties one by one in a fixed order and stops at the first
        ''' failure. Settings saved before the failure stay saved, because nothing here undoes them.
        ''' For example, if saving BTBVariante sets an error, the first four settings are already
        ''' written and nothing from InAktivWochen onward is written. pintBenuzterNr is used only
        ''' for UrlaubsplanerMitarbStatusAnzeigen.
        ''' </summary>
        Public Overrides Sub Update(pEntity As XPlanerEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
            ' Cleared first, because an empty string is how the caller, and each step below,
            ' recognises success.
            prefstrErrMsg = ""
            Try

                ' An empty filter means save everything. Otherwise the check uses the NameOf text,
                ' so filter entries must match property names exactly.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBArbeitsfortschritteAnzeigen)) Then
                    ' The first five settings pass ComputerUser as the third argument. The next
                    ' five pass String.Empty and the last passes the user number, so the settings
                    ' are not all keyed the same way.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.BTBArbeitsfortschritteAnzeigen), pEntity.BTBArbeitsfortschritteAnzeigen.ToString(), ComputerUser, prefstrErrMsg)
                    ' Each block stops on the first error message so later settings are not
                    ' attempted after a failure.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBArbeitsnotizenAnzeigen)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.BTBArbeitsnotizenAnzeigen), pEntity.BTBArbeitsnotizenAnzeigen.ToString(), ComputerUser, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBProjektnotizenAnzeigen)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.BTBProjektnotizenAnzeigen), pEntity.BTBProjektnotizenAnzeigen.ToString(), ComputerUser, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBTätigkeitenAnzeigen)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.BTBTätigkeitenAnzeigen), pEntity.BTBTätigkeitenAnzeigen.ToString(), ComputerUser, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBVariante)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.BTBVariante), pEntity.BTBVariante.ToString(), ComputerUser, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.InAktivWochen)) Then
                    ' Integer values are saved with ToString and read back in Get with
                    ' Integer.TryParse.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.InAktivWochen), pEntity.InAktivWochen.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                ' The filter is matched against the literal "TagesplanungAutoUploadToSelreVex",
                ' but the value is stored under "TagesplanungAutoUpload". Renaming the property
                ' does not change either string, so a filtered save would silently skip this
                ' setting. Both literals must stay in step with Get.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TagesplanungAutoUploadToSelreVex") Then
                    EinstRepo.EinstellungSpeichern("TagesplanungAutoUpload", pEntity.TagesplanungAutoUploadToSelreVex.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.TagesplanungAutoUploadToOutlook)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.TagesplanungAutoUploadToOutlook), pEntity.TagesplanungAutoUploadToOutlook.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.TagesplanungUploadZeitraumTage)) Then
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.TagesplanungUploadZeitraumTage), pEntity.TagesplanungUploadZeitraumTage.ToString(), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.OutlookKalender)) Then
                    ' OutlookKalender is already a string, so it is passed as it stands, with no
                    ' ToString call.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.OutlookKalender), pEntity.OutlookKalender, String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.UrlaubsplanerMitarbStatusAnzeigen)) Then
                    ' This is the only setting stored against pintBenuzterNr, as text.
                    EinstRepo.EinstellungSpeichern(NameOf(XPlanerEinstellungen.UrlaubsplanerMitarbStatusAnzeigen), pEntity.UrlaubsplanerMitarbStatusAnzeigen.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If


            Catch ex As Exception
                ' Any exception is turned into the error message, so callers see a message and
                ' never the exception.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Loads each selected setting and parses it into a new XPlanerEinstellungen. It returns
        ''' Nothing either on error, with a message set, or when no selected setting was found, with
        ''' the message empty. Callers must use prefstrErrMsg to tell these cases apart. Properties
        ''' whose setting is missing or filtered out keep the values the constructor gives them.
        ''' </summary>
        Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XPlanerEinstellungen
            ' Cleared so that a non-empty value after any EinstellungLaden call marks that call as
            ' failed.
            prefstrErrMsg = ""

            Try
                ' Starts as Nothing and the same variable is passed to every EinstellungLaden call
                ' below.
                Dim liste As List(Of Entities.Einstellung) = Nothing
                ' Created lazily by the first setting actually found. If none is found, the method
                ' returns Nothing instead of an empty entity.
                Dim result As XPlanerEinstellungen = Nothing

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBArbeitsfortschritteAnzeigen)) Then

                    ' The user number is passed on loading every setting, including those that
                    ' Update saves with ComputerUser or String.Empty as the third argument.
                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.BTBArbeitsfortschritteAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    ' Stopping here drops any settings already parsed into result, so a partial
                    ' entity is never returned.
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    ' A Nothing return with no error means the setting is not stored, and the
                    ' property is left untouched.
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        ' Every loaded row is kept on the entity in load order, next to the parsed
                        ' property value.
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' Update writes "True" or "False", which Boolean.TryParse reads back. On
                        ' unparsable text the ByRef property is set to False, not left as it was,
                        ' so "ja" gives False.
                        Boolean.TryParse(entityEinstellung.Wert, result.BTBArbeitsfortschritteAnzeigen)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBArbeitsnotizenAnzeigen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.BTBArbeitsnotizenAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)
                        Boolean.TryParse(entityEinstellung.Wert, result.BTBArbeitsnotizenAnzeigen)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBProjektnotizenAnzeigen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.BTBProjektnotizenAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        Boolean.TryParse(entityEinstellung.Wert, result.BTBProjektnotizenAnzeigen)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBTätigkeitenAnzeigen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.BTBTätigkeitenAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        Boolean.TryParse(entityEinstellung.Wert, result.BTBTätigkeitenAnzeigen)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.BTBVariante)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.BTBVariante), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' A failed parse writes 0 to the property. For example, "3" gives 3, while
                        ' "3.5" or an empty value gives 0.
                        Integer.TryParse(entityEinstellung.Wert, result.BTBVariante)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.InAktivWochen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.InAktivWochen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' Same parse rule as BTBVariante: text that is not a plain integer leaves
                        ' InAktivWochen at 0.
                        Integer.TryParse(entityEinstellung.Wert, result.InAktivWochen)
                    End If
                End If

                ' Same split as in Update: the filter name is "TagesplanungAutoUploadToSelreVex"
                ' and the stored key is "TagesplanungAutoUpload". Changing either string here or
                ' in Update alone stops the setting from round-tripping.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TagesplanungAutoUploadToSelreVex") Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, "TagesplanungAutoUpload", pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then


                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' The value loaded under the shorter key is written to the property
                        ' TagesplanungAutoUploadToSelreVex.
                        Boolean.TryParse(entityEinstellung.Wert, result.TagesplanungAutoUploadToSelreVex)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.TagesplanungAutoUploadToOutlook)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.TagesplanungAutoUploadToOutlook), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then


                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)
                        Boolean.TryParse(entityEinstellung.Wert, result.TagesplanungAutoUploadToOutlook)
                    End If
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.TagesplanungUploadZeitraumTage)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.TagesplanungUploadZeitraumTage), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then


                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)
                        ' Parsed like the other integers, so a failed parse sets the property to
                        ' 0.
                        Integer.TryParse(entityEinstellung.Wert, result.TagesplanungUploadZeitraumTage)
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.OutlookKalender)) Then
                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.OutlookKalender), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)
                        ' Copied without parsing, so whatever text is stored, including an empty
                        ' value, becomes the property value.
                        result.OutlookKalender = entityEinstellung.Wert
                    End If
                End If

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(XPlanerEinstellungen.UrlaubsplanerMitarbStatusAnzeigen)) Then

                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, NameOf(XPlanerEinstellungen.UrlaubsplanerMitarbStatusAnzeigen), pintBenuzterNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg)

                        Return Nothing
                    End If
                    If Not IsNothing(entityEinstellung) Then
                        If IsNothing(result) Then
                            result = New XPlanerEinstellungen()
                        End If
                        result.OriginalEinstellungen.Add(entityEinstellung)

                        ' This value was saved against the user number in Update, and it is loaded
                        ' here with that same number.
                        Boolean.TryParse(entityEinstellung.Wert, result.UrlaubsplanerMitarbStatusAnzeigen)
                    End If
                End If
                ' Nothing here when every selected setting was absent, including when the filter
                ' names no setting this method knows.
                Return result
            Catch ex As Exception
                ' The exception becomes the message and the result is Nothing, matching the early
                ' returns above.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
                Return Nothing
            End Try

        End Function
    End Class

End Namespace
