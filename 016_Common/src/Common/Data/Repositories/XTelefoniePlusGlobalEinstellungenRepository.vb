' Stores and loads a fixed set of telephony settings, each as its own named text entry, through
' EinstRepo. Update turns every selected property of the entity into a string and saves it under a
' key that matches the property name. Get reads the same keys back and parses them into a new
' settings object. Both methods use PropertiesFilter the same way: an empty filter selects every
' setting, and otherwise only the listed keys are handled. Errors come back in the ByRef message
' string, not as exceptions, and the first non-empty message ends the call.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
Public Class XTelefoniePlusGlobalEinstellungenRepository
    Inherits EinstellungenRepositoryBase(Of XTelefoniePlusGlobalEinstellungen)

    ''' <summary>
    ''' Holds the DataAccess given to the constructor. It is set only there and is read through the
    ''' DA override.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Gives the base class the DataAccess instance that was passed to the constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Fixed name for this settings group. It is the same for every instance, whatever DataAccess
    ''' is used.
    ''' </summary>
    Public Overrides ReadOnly Property DBName As String
        Get
            Return "XTelefoniePlusGlobal"
        End Get
    End Property

    ''' <summary>
    ''' Stores pDA exactly as given, with no check, so DA returns whatever the caller passed in.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub


    ''' <summary>
    ''' Saves the selected properties in a fixed order, one EinstellungSpeichern call per key. Every
    ''' save passes ComputerUser as the owner argument. If one save fails, the saves before it have
    ''' already been made and are not undone here, and the settings after it are not attempted.
    ''' </summary>
    Public Overrides Sub Update(pEntity As XTelefoniePlusGlobalEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
        ' Clears the message first, so a stale text from the caller cannot trigger the early exits
        ' below.
        prefstrErrMsg = ""
        Try
            ' Filter example: if PropertiesFilter holds only "TapiLine", this test and every other
            ' one except the TapiLine block is false, so only one entry is written. An empty
            ' filter writes all eleven.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteAnzeigen") Then
                ' Boolean.ToString gives "True" or "False", and Boolean.TryParse in Get reads both
                ' back.
                EinstRepo.EinstellungSpeichern("AnruflisteAnzeigen", pEntity.AnruflisteAnzeigen.ToString, ComputerUser, prefstrErrMsg)
                ' Any non-empty message from the save counts as a failure and stops the method,
                ' leaving the remaining keys unwritten.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNr") Then
                ' The integer is saved as its decimal text, for example 17 becomes "17", which
                ' Integer.TryParse in Get turns back into 17.
                EinstRepo.EinstellungSpeichern("BenutzerNr", pEntity.BenutzerNr.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Letzte_Firma") Then
                EinstRepo.EinstellungSpeichern("Letzte_Firma", pEntity.Letzte_Firma.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TapiLine") Then
                ' TapiLine is already a string, so it is passed through unchanged, and Get assigns
                ' the stored text back directly.
                EinstRepo.EinstellungSpeichern("TapiLine", pEntity.TapiLine, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Amtskennziffer") Then
                ' Amtskennziffer is also passed as it is, with no conversion, matching the direct
                ' assignment in Get.
                EinstRepo.EinstellungSpeichern("Amtskennziffer", pEntity.Amtskennziffer, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteEntgangeneNichtAnzeigen") Then
                EinstRepo.EinstellungSpeichern("AnruflisteEntgangeneNichtAnzeigen", pEntity.AnruflisteEntgangeneNichtAnzeigen.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteAnzahlLetzteAnrufeAnzeigen") Then
                EinstRepo.EinstellungSpeichern("AnruflisteAnzahlLetzteAnrufeAnzeigen", pEntity.AnruflisteAnzahlLetzteAnrufeAnzeigen.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FrmMain_Window") Then
                ' Saved with ToString. Get assigns the stored text straight back to FrmMain_Window
                ' without parsing.
                EinstRepo.EinstellungSpeichern("FrmMain_Window", pEntity.FrmMain_Window.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AmtskennzifferWennTelNrZeichen") Then
                ' Saved with ToString. Get assigns the stored Wert back directly instead of
                ' parsing it.
                EinstRepo.EinstellungSpeichern("AmtskennzifferWennTelNrZeichen", pEntity.AmtskennzifferWennTelNrZeichen.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TelefonanlageFiltertAmtskennziffer") Then
                EinstRepo.EinstellungSpeichern("TelefonanlageFiltertAmtskennziffer", pEntity.TelefonanlageFiltertAmtskennziffer.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MediaModeInteractiveVoice") Then
                ' Saved as "True" or "False", read back in Get with Boolean.TryParse.
                EinstRepo.EinstellungSpeichern("MediaModeInteractiveVoice", pEntity.MediaModeInteractiveVoice.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FensterInVordergrundEingehendeAnrufe") Then
                ' Last key in the write order. Once it succeeds, prefstrErrMsg stays empty.
                EinstRepo.EinstellungSpeichern("FensterInVordergrundEingehendeAnrufe", pEntity.FensterInVordergrundEingehendeAnrufe.ToString, ComputerUser, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Any exception from a save, or from calling ToString on a property, is turned into
            ' the message text, so callers only ever see failure through prefstrErrMsg.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the entity only from the entries that were found. The result is Nothing when none of
    ''' the selected keys exist, and also on any error, so callers must check prefstrErrMsg to tell
    ''' the two cases apart. Unlike Update, each lookup here uses pintBenuzterNr.
    ''' </summary>
    Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XTelefoniePlusGlobalEinstellungen
        ' Cleared so that only errors raised in this call lead to the early Return Nothing checks.
        prefstrErrMsg = ""
        Dim EinstListe As List(Of Einstellung)
        Dim Einst As XTelefoniePlusGlobalEinstellungen
        Try
            ' The same EinstListe variable is handed to every EinstellungLaden call. What the
            ' loader does with it is decided inside EinstRepo.
            EinstListe = Nothing
            ' The entity is created only when the first entry is found, so a filter or store that
            ' yields no entries returns Nothing, not an empty object.
            Einst = Nothing

            Dim einstAnruflisteAnzeigen As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnruflisteAnzeigen") Then
                einstAnruflisteAnzeigen = EinstRepo.EinstellungLaden(EinstListe, "AnruflisteAnzeigen", pintBenuzterNr, prefstrErrMsg)
                ' A load error returns Nothing and throws away anything built so far, so the
                ' caller never gets a partly filled object together with an error message.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstAnruflisteAnzeigen) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    ' The raw loaded record is kept in OriginalEinstellungen next to the parsed
                    ' value, one record per key that was found.
                    Einst.OriginalEinstellungen.Add(einstAnruflisteAnzeigen)
                    ' If parsing fails, the property becomes False. For example, a Wert of "ja"
                    ' gives False, while "True" or "true" gives True.
                    Boolean.TryParse(einstAnruflisteAnzeigen.Wert, Einst.AnruflisteAnzeigen)
                End If
            End If


            Dim einstBenutzerNr As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BenutzerNr") Then
                einstBenutzerNr = EinstRepo.EinstellungLaden(EinstListe, "BenutzerNr", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstBenutzerNr) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstBenutzerNr)
                    ' If parsing fails, the result is 0. For example, "abc" gives 0, and so does
                    ' "99999999999" because it overflows Integer; "42" gives 42.
                    Integer.TryParse(einstBenutzerNr.Wert, Einst.BenutzerNr)
                End If
            End If


            Dim einstLetzteFirma As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Letzte_Firma") Then
                einstLetzteFirma = EinstRepo.EinstellungLaden(EinstListe, "Letzte_Firma", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstLetzteFirma) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstLetzteFirma)
                    ' Parsed like BenutzerNr, so text that is not a number becomes 0 instead of
                    ' raising an error.
                    Integer.TryParse(einstLetzteFirma.Wert, Einst.Letzte_Firma)
                End If
            End If


            Dim einstTapiLine As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("TapiLine") Then
                einstTapiLine = EinstRepo.EinstellungLaden(EinstListe, "TapiLine", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstTapiLine) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstTapiLine)
                    ' String settings are copied without conversion, so an empty stored value
                    ' stays an empty string.
                    Einst.TapiLine = einstTapiLine.Wert
                End If
            End If


            Dim einstAmtskennziffer As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Amtskennziffer") Then
                einstAmtskennziffer = EinstRepo.EinstellungLaden(EinstListe, "Amtskennziffer", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstAmtskennziffer) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstAmtskennziffer)
                    ' The dialling prefix is kept as stored text with no validation.
                    Einst.Amtskennziffer = einstAmtskennziffer.Wert
                End If
            End If


            Dim einstEntgangeneNichtAnzeigen As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnruflisteEntgangeneNichtAnzeigen") Then
                einstEntgangeneNichtAnzeigen = EinstRepo.EinstellungLaden(EinstListe, "AnruflisteEntgangeneNichtAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstEntgangeneNichtAnzeigen) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstEntgangeneNichtAnzeigen)
                    ' Parsed like the other flags, so any text that is not "true" or "false",
                    ' ignoring case, becomes False.
                    Boolean.TryParse(einstEntgangeneNichtAnzeigen.Wert, Einst.AnruflisteEntgangeneNichtAnzeigen)
                End If
            End If


            Dim einstAnzahlLetzteAnrufe As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnruflisteAnzahlLetzteAnrufeAnzeigen") Then
                einstAnzahlLetzteAnrufe = EinstRepo.EinstellungLaden(EinstListe, "AnruflisteAnzahlLetzteAnrufeAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstAnzahlLetzteAnrufe) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstAnzahlLetzteAnrufe)
                    ' A stored count that cannot be parsed becomes 0.
                    Integer.TryParse(einstAnzahlLetzteAnrufe.Wert, Einst.AnruflisteAnzahlLetzteAnrufeAnzeigen)
                End If
            End If


            Dim einstFrmMainWindow As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("FrmMain_Window") Then
                einstFrmMainWindow = EinstRepo.EinstellungLaden(EinstListe, "FrmMain_Window", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstFrmMainWindow) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstFrmMainWindow)
                    ' Kept as raw text, matching the ToString write in Update.
                    Einst.FrmMain_Window = einstFrmMainWindow.Wert
                End If
            End If


            Dim einstAmtskennzifferWennZeichen As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AmtskennzifferWennTelNrZeichen") Then
                einstAmtskennzifferWennZeichen = EinstRepo.EinstellungLaden(EinstListe, "AmtskennzifferWennTelNrZeichen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstAmtskennzifferWennZeichen) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstAmtskennzifferWennZeichen)
                    ' Assigned directly from Wert, although Update writes this property with
                    ' ToString.
                    Einst.AmtskennzifferWennTelNrZeichen = einstAmtskennzifferWennZeichen.Wert
                End If
            End If


            Dim einstFiltertAmtskennziffer As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("TelefonanlageFiltertAmtskennziffer") Then
                einstFiltertAmtskennziffer = EinstRepo.EinstellungLaden(EinstListe, "TelefonanlageFiltertAmtskennziffer", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstFiltertAmtskennziffer) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstFiltertAmtskennziffer)
                    ' The same Boolean parsing rule applies: unparsable text gives False.
                    Boolean.TryParse(einstFiltertAmtskennziffer.Wert, Einst.TelefonanlageFiltertAmtskennziffer)
                End If
            End If


            Dim einstMediaModeVoice As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MediaModeInteractiveVoice") Then
                einstMediaModeVoice = EinstRepo.EinstellungLaden(EinstListe, "MediaModeInteractiveVoice", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstMediaModeVoice) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstMediaModeVoice)
                    ' The same Boolean parsing rule applies: unparsable text gives False.
                    Boolean.TryParse(einstMediaModeVoice.Wert, Einst.MediaModeInteractiveVoice)
                End If
            End If


            Dim einstFensterInVordergrund As Einstellung

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("FensterInVordergrundEingehendeAnrufe") Then
                einstFensterInVordergrund = EinstRepo.EinstellungLaden(EinstListe, "FensterInVordergrundEingehendeAnrufe", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                If Not IsNothing(einstFensterInVordergrund) Then
                    If IsNothing(Einst) Then
                        Einst = New XTelefoniePlusGlobalEinstellungen
                    End If
                    Einst.OriginalEinstellungen.Add(einstFensterInVordergrund)
                    ' Last key in the read order, which matches the order used in Update.
                    Boolean.TryParse(einstFensterInVordergrund.Wert, Einst.FensterInVordergrundEingehendeAnrufe)
                End If
            End If

            ' Einst is still Nothing here if none of the selected keys were found.
            Return Einst

        Catch ex As Exception
            ' An exception turns into a message and a Nothing result, the same signal as a load
            ' error.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function


End Class
End Namespace
