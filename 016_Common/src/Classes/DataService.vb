' Wraps the data repositories behind one service built from a single DataAccess. It covers call
' list entries, addresses, contacts, users with their companies, and the global settings record.
' Each method creates a fresh repository for the call and hands it the shared DataAccess, plus an
' address group or user number where the repository needs one, then returns its result. Errors
' come back through the ByRef message string. An empty message after a call means success, as the
' methods here test themselves. Some methods clear the message first and catch exceptions into it,
' while the plain pass-through ones leave both to the repository.
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace Classes
    Public Class DataService
        ''' <summary>
        ''' Set only by the constructor; every repository created below receives this same instance.
        ''' </summary>
        Private _DA As Common.VB.Classes.DataAccess = Nothing
        Private ReadOnly Property DA As Common.VB.Classes.DataAccess
            Get
                Return (_DA)
            End Get
        End Property

        Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess)
            _DA = pDA
        End Sub

        Public Sub DeleteAnrufliste(ByVal plisAnrufe As List(Of Anrufliste),
                               ByRef prefstrErrMsg As String)

            ' One repository instance is reused for every entry in the list.
            Dim repoAnrufliste As AnruflisteRepository = New AnruflisteRepository(DA)

            ' The deletions share one transaction scope, and Complete is reached only when every
            ' Delete leaves the message empty.
            Using ts As Common.VB.Classes.Transactions.ITransactionScope = Common.VB.Classes. _
                         Transactions.TransactionScopeFactory.CreateScope()

                For Each anrAnruf As Anrufliste In plisAnrufe
                    repoAnrufliste.Delete(anrAnruf.RecordNr, prefstrErrMsg)
                    If (Not (String.IsNullOrEmpty(prefstrErrMsg))) Then
                        ' The first failing entry stops the loop, so later entries are never
                        ' attempted. Returning from inside Using still disposes the scope, but
                        ' without calling Complete.
                        Return
                    End If
                Next

                ' Reached only after every entry was deleted without a message; an empty input
                ' list also gets here and completes a scope with no work in it.
                ts.Complete()

            End Using

        End Sub

        Public Function GetAdresseByKundenNr(ByVal penuAdressgruppe As EnumAdressgruppe,
                                             ByVal pstrKundenNr As String,
                                             ByRef prefstrErrMsg As String) As Adresse

            ' The address group is fixed when the repository is built, so searching another group
            ' needs another repository, as GetListAdressenByPhoneNumber does for each group.
            Dim repoAdresse As AdresseRepository = New AdresseRepository(DA, penuAdressgruppe)

            Return (repoAdresse.GetByKundenNr(pstrKundenNr, prefstrErrMsg))

        End Function

        Public Function GetAnrufByAnrufIDAndTelNr(ByVal pstrTelNr As String,
                                            ByVal pintAnrufID As Integer,
                                            ByRef prefstrErrMsg As String) As Anrufliste

            Dim repoAnrufliste As AnruflisteRepository = New AnruflisteRepository(DA)
            ' The repository takes the call ID first and the phone number second, the reverse of
            ' this method's parameters.
            Return (repoAnrufliste.GetByAnrufIDAndTelNr(pintAnrufID, pstrTelNr, prefstrErrMsg))

        End Function

        Public Function GetAnrufByRecordNr(ByVal pintRecordNr As Integer,
                                ByRef prefstrErrMsg As String) As Anrufliste

            Dim repoAnrufliste As AnruflisteRepository = New AnruflisteRepository(DA)

            Return (repoAnrufliste.GetByRecordNr(pintRecordNr, prefstrErrMsg))

        End Function

        Public Function GetAnrufByTelNrStatus(ByVal pstrTelNr As String, ByVal pstrStatus As String,
                                              ByRef prefstrErrMsg As String) As Anrufliste

            Dim repo As AnruflisteRepository = New AnruflisteRepository(DA)

            Return (repo.GetByTelNrAndStatus(pstrTelNr, pstrStatus, prefstrErrMsg))

        End Function

        Public Function GetAnsprechpartnerByRecordNr(ByVal penuAdressgruppe As EnumAdressgruppe,
                                           ByVal pintRecordNr As Integer,
                                           ByRef prefstrErrMsg As String) As Ansprechpartner

            Dim repoAnsprechpartner As AnsprechpartnerRepository = _
                 New AnsprechpartnerRepository(DA, penuAdressgruppe)

            Return (repoAnsprechpartner.GetByRecordNr(pintRecordNr, prefstrErrMsg))

        End Function

        Public Function GetBenutzerByBenutzerNr(ByVal pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As VelvelorPasswd

            Dim repo As VelvelorPasswdRepository = New VelvelorPasswdRepository(DA)

            Return (repo.GetByNummer(pintBenutzerNr, prefstrErrMsg))

        End Function

        Public Function GetBenutzerByPasswd(ByVal pstrPassword As String,
                                            ByRef prefstrErrMsg As String) As VelvelorPasswd

            Dim repo As VelvelorPasswdRepository = New VelvelorPasswdRepository(DA)

            ' The password goes through EncryptPasswd first, and only the encrypted result is
            ' given to the repository for matching.
            Dim passwdEncrypted As String = Common.VB.Classes.Cryptography.WDPasswdEncryption.EncryptPasswd(pstrPassword)

            Return (repo.GetByPasswd(passwdEncrypted, prefstrErrMsg))

        End Function

        Public Function GetListAdressenByPhoneNumber(ByVal pstrPhoneNumber As String,
                                             ByRef prefstrErrMsg As String) _
                                             As List(Of Adresse)

            Dim repolistAdresse As List(Of AdresseRepository)

            ' Cleared up front so a message left from an earlier call cannot be mistaken for a
            ' failure of this one.
            prefstrErrMsg = ""

            Try

                ' Enum.GetValues returns the members sorted by value, so the groups are searched,
                ' and their hits appended, in that order.
                Dim lisAdrGrp As List(Of EnumAdressgruppe) = _
                 System.Enum.GetValues(GetType(EnumAdressgruppe)).OfType(Of EnumAdressgruppe).ToList

                ' Every address group except Manuell gets its own repository; an enum with two
                ' groups plus Manuell, for example, yields two repositories and two searches.
                repolistAdresse = _
                 lisAdrGrp.Where(Function(enuAdrGrp) (enuAdrGrp <> EnumAdressgruppe.Manuell)) _
                  .Select(Function(enuAdrGrp) (New AdresseRepository(DA, enuAdrGrp))).ToList

                Dim lisAdr As List(Of Adresse) = New List(Of Adresse)

                For Each repoAdresse As AdresseRepository In repolistAdresse

                    Dim lisResults As List(Of Adresse)
                    lisResults = repoAdresse.GetListByPhoneNumber(pstrPhoneNumber, prefstrErrMsg)

                    ' The first group that reports an error ends the search and discards hits
                    ' already gathered from earlier groups. The caller therefore gets either all
                    ' matches or an empty list with a message.
                    If (Not (String.IsNullOrEmpty(prefstrErrMsg))) Then
                        Return (New List(Of Adresse))
                    End If

                    lisAdr.AddRange(lisResults)
                Next

                Return (lisAdr)

            Catch ex As Exception

                ' Exceptions, including any raised while building the repositories, become a
                ' message and an empty list, never Nothing.
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
                Return (New List(Of Adresse))

            End Try

        End Function

        Public Function GetListAnrufeByBenutzerNr(ByVal pintBenutzerNr As Integer,
                                                  ByVal pbolEntgangeneNichtAnzeigen As Boolean,
                                                  ByVal pbolTelefonNotizenNichtAnzeigen As Boolean,
                                                  ByVal pstrStatus As String, ByVal pintMaxCount As Integer,
                                                  ByRef prefstrErrMsg As String) As List(Of Anrufliste)

            Dim repoAnrufliste As AnruflisteRepository = _
             New AnruflisteRepository(DA)

            ' The repository expects the message before the maximum count, unlike this method's
            ' signature.
            Return (repoAnrufliste.GetListByBenutzerNummer(pintBenutzerNr, pbolEntgangeneNichtAnzeigen,
                                            pbolTelefonNotizenNichtAnzeigen,
                                            pstrStatus, prefstrErrMsg,
                                            pintMaxCount))

        End Function

        Public Function GetListAnrufeByTelNrStatusAnrufID(ByVal pstrTelNr As String, ByVal pstrStatus As String,
                                               ByVal pintAnrufID As Integer,
                                               ByRef prefstrErrMsg As String) As List(Of Anrufliste)

            Dim repo As AnruflisteRepository = New AnruflisteRepository(DA)

            ' The status is passed before the phone number, the reverse of this method's
            ' parameters.
            Return (repo.GetByTelNrStatusAnrufID(pstrStatus, pstrTelNr, pintAnrufID, prefstrErrMsg))

        End Function

        Public Function GetListBenutzer(ByRef prefstrErrMsg As String) As List(Of VelvelorPasswd)

            Dim repo As VelvelorPasswdRepository = New VelvelorPasswdRepository(DA)

            Return (repo.GetList(prefstrErrMsg))

        End Function

        Public Function GetListBenutzerFirmen(ByVal pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of VelvelorBenutzerFirma)

            ' The user number goes into the repository's constructor, so GetList, which takes no
            ' filter of its own, works for that user number.
            Dim repo As VelvelorBenutzerFirmaRepository = New VelvelorBenutzerFirmaRepository(DA, pintBenutzerNr)

            Return (repo.GetList(prefstrErrMsg))

        End Function

        Public Function GetXTelefoniePlusGlobalEinstellungen(ByRef prefstrErrMsg As String) As XTelefoniePlusGlobalEinstellungen

            prefstrErrMsg = ""

            Try

                Dim repoEinst As Common.VB.Data.Repositories.XTelefoniePlusGlobalEinstellungenRepository = _
                 New Common.VB.Data.Repositories.XTelefoniePlusGlobalEinstellungenRepository(DA)

                ' Reads the record with key 0, the same key the update method below writes to.
                Dim retEinst As XTelefoniePlusGlobalEinstellungen = repoEinst.Get(0, prefstrErrMsg)
                If (Not (String.IsNullOrEmpty(prefstrErrMsg))) Then
                    ' Nothing is returned only for an error; a missing record is handled next.
                    Return (Nothing)
                End If

                If (IsNothing(retEinst)) Then
                    ' When no record exists yet, the caller gets a new default entity, so a
                    ' non-Nothing result is guaranteed on success.
                    retEinst = New XTelefoniePlusGlobalEinstellungen()
                End If

                Return (retEinst)

            Catch ex As Exception

                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
                Return (Nothing)

            End Try

        End Function

        Public Sub InsertAdresse(ByVal pAdresse As Adresse, ByRef prefstrErrMsg As String)

            Dim repoAdresse As Common.VB.Data.Repositories.AdresseRepository = _
                 New Common.VB.Data.Repositories.AdresseRepository(DA, pAdresse.Adressgruppe)

            repoAdresse.Insert(pAdresse, prefstrErrMsg)

        End Sub

        Public Sub InsertAnruf(ByVal pAnruf As Anrufliste, ByRef prefstrErrMsg As String)

            Dim repoAnruf As Common.VB.Data.Repositories.AnruflisteRepository = _
                 New Common.VB.Data.Repositories.AnruflisteRepository(DA)

            repoAnruf.Insert(pAnruf, prefstrErrMsg)

        End Sub

        Public Sub UpdateAnruf(ByVal pAnruf As Anrufliste, ByRef prefstrErrMsg As String)

            ' Unlike InsertAnruf, this clears the message and turns exceptions into it, so it does
            ' not throw.
            prefstrErrMsg = ""

            Try

                Dim repoAnruf As Common.VB.Data.Repositories.AnruflisteRepository = _
                 New Common.VB.Data.Repositories.AnruflisteRepository(DA)

                repoAnruf.Update(pAnruf, prefstrErrMsg)

            Catch ex As Exception

                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            End Try

        End Sub

        Public Sub UpdateXTelefoniePlusGlobalEinstellungen(ByVal pEinst As XTelefoniePlusGlobalEinstellungen,
                                             ByRef prefstrErrMsg As String,
                                             Optional ByVal plisPropFilter As List(Of String) = Nothing)

            prefstrErrMsg = ""

            Try

                Dim repoEinst As Common.VB.Data.Repositories.XTelefoniePlusGlobalEinstellungenRepository = _
                 New Common.VB.Data.Repositories.XTelefoniePlusGlobalEinstellungenRepository(DA)

                ' When a list is given, each name in it is added to the fresh repository's
                ' PropertiesFilter before Update runs; the caller's list itself is only read.
                If (Not (IsNothing(plisPropFilter))) Then
                    plisPropFilter.ForEach(Sub(strProp As String)
                                               repoEinst.PropertiesFilter.Add(strProp)
                                           End Sub)

                End If

                ' Key 0 matches the record read by GetXTelefoniePlusGlobalEinstellungen.
                repoEinst.Update(pEinst, 0, prefstrErrMsg)

            Catch ex As Exception

                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            End Try

        End Sub

    End Class

End Namespace
