' Maps the XPASGlobalEinstellungen entity to individually named settings, one per property, saving
' them through EinstRepo.EinstellungSpeichern in Update and loading them through
' EinstRepo.EinstellungLaden in Get. Both methods walk the properties in the same fixed order. A
' non-empty PropertiesFilter limits the work to the setting names it contains, while an empty
' filter selects every setting. Values are kept as text: strings unchanged, Boolean, Integer and
' enum values via ToString and read back with TryParse, and WebServerAdresse encrypted with Coding
' and CODING_KEY_DB. Failures come back through the ByRef error message, and the first one ends
' the method.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
Public Class XPASGlobalEinstellungenRepository
    Inherits EinstellungenRepositoryBase(Of XPASGlobalEinstellungen)

    ''' <summary>
    ''' Key text passed to Coding for WebServerAdresse in both Update and Get; if it changes, Get
    ''' can no longer decrypt addresses saved earlier.
    ''' </summary>
    Private Const CODING_KEY_DB As String = "<CODING_KEY_DB>"

    Private _DA As DataAccess

    ''' <summary>
    ''' Keeps pDA without any check; this is the only place _DA is assigned.
    ''' </summary>
    Sub New(ByVal pDA As DataAccess)
        _DA = pDA
    End Sub

    ''' <summary>
    ''' Returns _DA exactly as it was given to the constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public Overrides ReadOnly Property DBName As String
        Get
            Return "XPASGlobal"
        End Get
    End Property
    ''' <summary>
    ''' Writes each selected property of pEntity as its own setting, in the order below, with
    ''' String.Empty as the third argument each time. An empty prefstrErrMsg after the call means
    ''' every selected setting was saved. The first non-empty message returns at once, so later
    ''' settings stay unsaved while earlier ones stay written, because nothing here undoes them.
    ''' </summary>
    Public Overrides Sub Update(pEntity As XPASGlobalEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)

        ' Cleared first so that a message left over from the caller is not mistaken for a failure
        ' of this call.
        prefstrErrMsg = ""

        ' Exceptions from any step, including the save calls and the encryption, become a message
        ' in the Catch block instead of propagating.
        Try

            ' Same test for every setting: Count = 0 selects all settings, otherwise only names
            ' the filter contains; for example, a filter holding only "UpdateState" skips every
            ' other block.
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RegKeyCode") Then
                ' RegKeyCode is stored as plain text, without encryption.
                EinstRepo.EinstellungSpeichern("RegKeyCode", pEntity.RegKeyCode, String.Empty, prefstrErrMsg)
                ' The save call reports failure only through prefstrErrMsg, so it is checked after
                ' each save; returning here means no later setting is written.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_18_11_0_Done") Then
                ' Boolean.ToString writes "True" or "False", which Boolean.TryParse in Get reads
                ' back.
                EinstRepo.EinstellungSpeichern("Update_18_11_0_Done", pEntity.Update_18_11_0_Done.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_22_05_0_Done") Then
                EinstRepo.EinstellungSpeichern("Update_22_05_0_Done", pEntity.Update_22_05_0_Done.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_24_09_0_Done") Then
                EinstRepo.EinstellungSpeichern("Update_24_09_0_Done", pEntity.Update_24_09_0_Done.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_24_09_1_Done") Then
                EinstRepo.EinstellungSpeichern("Update_24_09_1_Done", pEntity.Update_24_09_1_Done.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressCurrentStep") Then
                ' Integer.ToString writes digits such as "3", which Integer.TryParse in Get reads
                ' back.
                EinstRepo.EinstellungSpeichern("UpdateProgressCurrentStep", pEntity.UpdateProgressCurrentStep.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateState") Then
                ' An enum value's ToString writes its member name, or its number when the value is
                ' not a defined member; Enum.TryParse in Get accepts both forms.
                EinstRepo.EinstellungSpeichern("UpdateState", pEntity.UpdateState.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressMsg1") Then
                ' Strings are passed to the save call as given, with no conversion.
                EinstRepo.EinstellungSpeichern("UpdateProgressMsg1", pEntity.UpdateProgressMsg1, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressMsg2") Then
                EinstRepo.EinstellungSpeichern("UpdateProgressMsg2", pEntity.UpdateProgressMsg2, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressStepsCount") Then
                EinstRepo.EinstellungSpeichern("UpdateProgressStepsCount", pEntity.UpdateProgressStepsCount.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If


            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("WebServerAdresse") Then
                ' Only WebServerAdresse is encrypted, as Base64 text. A Nothing address makes
                ' Encoding.GetBytes throw, which the Catch block turns into the error message, so
                ' the URL settings after it are not written.
                Dim strValueDB As String = VB.Classes.Cryptography.Coding.Encrypt(pEntity.WebServerAdresse, CODING_KEY_DB)
                EinstRepo.EinstellungSpeichern("WebServerAdresse", strValueDB, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            ' The service base URLs are stored as plain text, unlike WebServerAdresse.
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("DokuAppWebServiceBaseUrl") Then
                EinstRepo.EinstellungSpeichern("DokuAppWebServiceBaseUrl", pEntity.DokuAppWebServiceBaseUrl, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("OnlineUnterschriftWebServiceBaseUrl") Then
                EinstRepo.EinstellungSpeichern("OnlineUnterschriftWebServiceBaseUrl", pEntity.OnlineUnterschriftWebServiceBaseUrl, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AdminWebServiceBaseUrl") Then
                EinstRepo.EinstellungSpeichern("AdminWebServiceBaseUrl", pEntity.AdminWebServiceBaseUrl, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("DatenWebServiceBaseUrl") Then
                EinstRepo.EinstellungSpeichern("DatenWebServiceBaseUrl", pEntity.DatenWebServiceBaseUrl, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SyncWebServiceBaseUrl") Then
                ' Last setting; reaching the end of the Try block leaves prefstrErrMsg empty,
                ' which signals full success.
                EinstRepo.EinstellungSpeichern("SyncWebServiceBaseUrl", pEntity.SyncWebServiceBaseUrl, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If
            End If


        Catch ex As Exception
            ' The exception becomes the returned message, so callers check prefstrErrMsg instead
            ' of catching.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads each selected setting for pintBenuzterNr, copies its value into a new
    ''' XPASGlobalEinstellungen and records each loaded Einstellung in OriginalEinstellungen. The
    ''' result is Nothing in two cases: a failure with a non-empty prefstrErrMsg, or an empty
    ''' message when no selected setting was found, so callers tell the two apart by the message. A
    ''' setting that is not found leaves its property at the entity's initial value.
    ''' </summary>
    Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XPASGlobalEinstellungen

        prefstrErrMsg = ""

        Try

            ' One list variable, starting as Nothing, is passed to every EinstellungLaden call in
            ' this method.
            Dim alstEinstellungen As List(Of Einstellung) = Nothing

            ' Created by the first setting that is found, so it stays Nothing when none of the
            ' selected settings exists.
            Dim pEntity As XPASGlobalEinstellungen = Nothing

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RegKeyCode") Then
                ' A Nothing result with an empty message is treated as an absent setting and
                ' skipped, not as an error.
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "RegKeyCode", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    ' Any error here discards the values already copied; the partly filled entity
                    ' is never returned.
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    ' Each found Einstellung is recorded in load order before its value is
                    ' converted, so it is kept even when parsing fails.
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    pEntity.RegKeyCode = einstellung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_18_11_0_Done") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "Update_18_11_0_Done", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    ' The property is passed ByRef, so VB copies the parse result back: "True" or
                    ' "true" gives True, while unreadable text such as "yes" sets the property to
                    ' False instead of leaving it unchanged.
                    Boolean.TryParse(einstellung.Wert, pEntity.Update_18_11_0_Done)
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_22_05_0_Done") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "Update_22_05_0_Done", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    Boolean.TryParse(einstellung.Wert, pEntity.Update_22_05_0_Done)
                End If
            End If


            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_24_09_0_Done") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "Update_24_09_0_Done", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    Boolean.TryParse(einstellung.Wert, pEntity.Update_24_09_0_Done)
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Update_24_09_1_Done") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "Update_24_09_1_Done", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    Boolean.TryParse(einstellung.Wert, pEntity.Update_24_09_1_Done)
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressCurrentStep") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "UpdateProgressCurrentStep", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    ' Same copy-back rule for Integer: "12" gives 12, while empty, non-numeric or
                    ' overflowing text sets the property to 0.
                    Integer.TryParse(einstellung.Wert, pEntity.UpdateProgressCurrentStep)
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateState") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "UpdateState", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    ' The enum type is inferred from the UpdateState property; a member name or a
                    ' number is accepted, and unreadable text sets the property to the enum's zero
                    ' value.
                    [Enum].TryParse(einstellung.Wert, pEntity.UpdateState)
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressMsg1") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "UpdateProgressMsg1", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    ' String settings are copied unchanged, including an empty value.
                    pEntity.UpdateProgressMsg1 = einstellung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressMsg2") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "UpdateProgressMsg2", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    pEntity.UpdateProgressMsg2 = einstellung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UpdateProgressStepsCount") Then
                Dim einstellung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "UpdateProgressStepsCount", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstellung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstellung)
                    ' Same Integer rule as above: "10" gives 10, and a failed parse gives 0.
                    Integer.TryParse(einstellung.Wert, pEntity.UpdateProgressStepsCount)
                End If
            End If


            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("WebServerAdresse") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "WebServerAdresse", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    ' Decrypted with the same CODING_KEY_DB that Update uses. Stored text that is
                    ' not valid Base64, or that was written with another key, throws, so the Catch
                    ' block returns Nothing and the settings loaded above are discarded.
                    Dim strValueWeb As String = VB.Classes.Cryptography.Coding.Decrypt(einstelung.Wert, CODING_KEY_DB)
                    pEntity.WebServerAdresse = strValueWeb
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("DokuAppWebServiceBaseUrl") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "DokuAppWebServiceBaseUrl", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    ' Base URLs are read back as plain text, matching how Update writes them.
                    pEntity.DokuAppWebServiceBaseUrl = einstelung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("OnlineUnterschriftWebServiceBaseUrl") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "OnlineUnterschriftWebServiceBaseUrl", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    pEntity.OnlineUnterschriftWebServiceBaseUrl = einstelung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AdminWebServiceBaseUrl") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "AdminWebServiceBaseUrl", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    pEntity.AdminWebServiceBaseUrl = einstelung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("DatenWebServiceBaseUrl") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "DatenWebServiceBaseUrl", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    pEntity.DatenWebServiceBaseUrl = einstelung.Wert
                End If
            End If

            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SyncWebServiceBaseUrl") Then
                Dim einstelung As Einstellung = EinstRepo.EinstellungLaden(alstEinstellungen, "SyncWebServiceBaseUrl", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(einstelung) Then
                    If IsNothing(pEntity) Then
                        pEntity = New XPASGlobalEinstellungen
                    End If
                    pEntity.OriginalEinstellungen.Add(einstelung)
                    pEntity.SyncWebServiceBaseUrl = einstelung.Wert
                End If
            End If

            ' Nothing here means no selected setting was found; prefstrErrMsg is still empty in
            ' that case.
            Return pEntity

        Catch ex As Exception
            ' Any exception, for example one from Decrypt, yields a message and Nothing, never a
            ' partly filled entity.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

End Class
End Namespace
