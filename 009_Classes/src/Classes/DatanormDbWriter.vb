' Writes parsed Datanorm objects into the database and gathers German log messages for the caller.
' For price lines (P), ArtikelPSatzAufbereiten builds each article and derives its purchase price
' and discount. UpdatePArtikel then saves the article and marks its row with DatanormSatzArt P.
' After that, UpdateLieferantendaten copies the marked rows' prices to the supplier table and
' ArtikelStammdatenBereinigen clears the mark, so these steps must run in this order. For long
' text lines (T), the text table is emptied and refilled. Errors come back through ByRef strings
' rather than exceptions and are appended to the log list.
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Classes
Imports Interfaces
Imports VB = Microsoft.VisualBasic

Namespace Classes

Public Class DatanormDbWriter

    ''' <summary>
    ''' Returns the log list, and an empty list means no step reported anything. Any Zeilenart other
    ''' than P or T writes nothing and returns an empty list.
    ''' </summary>
    Public Shared Function DatanormObjekteInDbSchreiben(plisDatanormObjekte As List(Of IDatanormObjekt)) As List(Of String)

        Dim dbAccess = AppSettings.DataAccess

        Dim strErrMsg As String = String.Empty
        Dim lstrProtokoll As New List(Of String)

        Dim ldtBearbeitetWann As DateTime = Date.Now

        Dim tmpArtikel As ArtikelStammdaten


        ' The list must hold at least one object, because the first one sets the branch and the
        ' supplier for the whole list. Every object is then cast to that branch's type, so a list
        ' mixing kinds would fail the cast.
        Dim lstrBetreffendeLieferantNr As String = plisDatanormObjekte(0).LieferantNr
        Dim lstrArt As String = plisDatanormObjekte(0).Zeilenart


        Select Case lstrArt
            Case "P"

                For Each obj As DatanormObjektArtikel In plisDatanormObjekte

                    strErrMsg = ""
                    tmpArtikel = ArtikelPSatzAufbereiten(obj, ldtBearbeitetWann, strErrMsg)

                    ' A preparation message is logged even when an article was still built, for
                    ' example when the discount lookup failed.
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        lstrProtokoll.Add(strErrMsg)
                    End If

                    ' Nothing means preparation threw, and the article is skipped. Only objects
                    ' with action UPDATE are written; the others are prepared but not stored.
                    If Not IsNothing(tmpArtikel) Then

                        If obj.AktionInDb = "UPDATE" Then

                            strErrMsg = ""

                            UpdatePArtikel(tmpArtikel, strErrMsg)

                            If Not String.IsNullOrEmpty(strErrMsg) Then
                                lstrProtokoll.Add(strErrMsg)
                            End If

                        End If

                    End If

                Next

                strErrMsg = ""
                ' Runs once after all articles and copies the prices of every row that
                ' UpdatePArtikel marked with P into the supplier data of the first object's
                ' supplier.
                UpdateLieferantendaten(lstrBetreffendeLieferantNr, "UPDATE", "P", ldtBearbeitetWann, strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    lstrProtokoll.Add(strErrMsg)
                End If

                strErrMsg = ""
                ' Clears the P mark only after the supplier copy, because that copy selects rows
                ' by the mark; swapping the two calls would copy nothing.
                ArtikelStammdatenBereinigen("P", strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    lstrProtokoll.Add(strErrMsg)
                End If

            Case "T"

                Dim tmpTexte As New List(Of Einfuegetexte)

                For Each obj As DatanormObjektLangtext In plisDatanormObjekte

                    Dim tmpText As New Einfuegetexte

                    With tmpText
                        .DatanormSatzArt = "T"
                        .ActionInDB = obj.AktionInDb
                        .Text = obj.Langtext
                        .TextNr = obj.LangTextNummer
                    End With

                    tmpTexte.Add(tmpText)

                Next

                ' Appends its messages directly to the same log list.
                LangtexteInTabelleEinfuegen(tmpTexte, lstrProtokoll)

        End Select


        Return lstrProtokoll

    End Function

    ''' <summary>
    ''' Loads the stored article by number and overwrites only its price fields and change stamp. It
    ''' returns False with a message when the lookup reports an error, when the article is missing,
    ''' when Verwaltung is 1, when the update fails or when anything throws; the caller uses only
    ''' the message.
    ''' </summary>
    Public Shared Function UpdatePArtikel(pArtikel As ArtikelStammdaten, ByRef prefstrErrMsg As String) As Boolean

        prefstrErrMsg = ""

        Dim strErrMsg As String = String.Empty


        Try

            Dim tmpArtikelRepo As New ArtikelStammdatenRepository(AppSettings.DataAccess)

            ' The filter lists every property read or written below, including Verwaltung, which
            ' is checked, and DatanormSatzArt, which is set.
            tmpArtikelRepo.PropertiesFilter.Add("ArtikelNr")
            tmpArtikelRepo.PropertiesFilter.Add("NettoEK")
            tmpArtikelRepo.PropertiesFilter.Add("Lagerpreis")
            tmpArtikelRepo.PropertiesFilter.Add("Rabattgruppe")
            tmpArtikelRepo.PropertiesFilter.Add("Rabatt")
            tmpArtikelRepo.PropertiesFilter.Add("Streckenpreis")
            tmpArtikelRepo.PropertiesFilter.Add("Festpreis")
            tmpArtikelRepo.PropertiesFilter.Add("GeändertWann")
            tmpArtikelRepo.PropertiesFilter.Add("GeändertWer")
            tmpArtikelRepo.PropertiesFilter.Add("RecordNr")
            tmpArtikelRepo.PropertiesFilter.Add("Verwaltung")
            tmpArtikelRepo.PropertiesFilter.Add("DatanormSatzArt")


            Dim tmpArtikel As ArtikelStammdaten

            tmpArtikel = tmpArtikelRepo.GetByArtikelNr(pArtikel.ArtikelNr, strErrMsg)

            ' Any lookup error is reported as "article not found", whatever its cause.
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "FEHLER: " & pArtikel.ArtikelNr & ": Artikel nicht gefunden"
                Return False
            End If

            If Not IsNothing(tmpArtikel) Then

                ' Verwaltung 1 excludes the article from price maintenance.
                If tmpArtikel.Verwaltung = "1" Then

                    prefstrErrMsg = pArtikel.ArtikelNr & ": Artikel bei Preispflege nicht berücksichtigen"
                    Return False

                End If

            Else

                prefstrErrMsg = pArtikel.ArtikelNr & ": Preis nicht geändert, da nicht vorhanden"
                Return False

            End If

            strErrMsg = ""

            With tmpArtikel
                .NettoEK = pArtikel.NettoEK
                .Lagerpreis = pArtikel.Lagerpreis
                .Rabattgruppe = pArtikel.Rabattgruppe
                .Rabatt = pArtikel.Rabatt
                .Streckenpreis = pArtikel.Streckenpreis
                .Festpreis = pArtikel.Festpreis
                .GeändertWann = pArtikel.GeändertWann
                .GeändertWer = pArtikel.GeändertWer
                ' Marks the row so that UpdateLieferantendaten picks it up;
                ' ArtikelStammdatenBereinigen removes the mark again.
                .DatanormSatzArt = "P"
            End With

            tmpArtikelRepo.Update(tmpArtikel, strErrMsg)

            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = pArtikel.ArtikelNr & ": Update nicht möglich"
                Return False
            End If

            Return True

        Catch ex As Exception

            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the stored NettoEK of an article, or 0 when the article is not found or the lookup
    ''' throws. Lookup errors come back through prefstrErrMsg.
    ''' </summary>
    Public Shared Function GetArtikelNettoEK(pstrArtikelNr As String, ByRef prefstrErrMsg As String) As Double

        prefstrErrMsg = ""

        Dim tmpNettoEK As Double = 0

        Try
            Dim tmpArtikelRepo As New ArtikelStammdatenRepository(AppSettings.DataAccess)

            Dim tmpArtikel As ArtikelStammdaten

            tmpArtikel = tmpArtikelRepo.GetByArtikelNr(pstrArtikelNr, prefstrErrMsg)

            If Not IsNothing(tmpArtikel) Then

                tmpNettoEK = tmpArtikel.NettoEK

            End If


        Catch ex As Exception

            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

        End Try

        Return tmpNettoEK

    End Function

    ''' <summary>
    ''' Looks up the company discount for a discount group of the supplier in
    ''' AppSettings.LieferantNr. Returns 0 when none is found or on an exception.
    ''' </summary>
    Public Shared Function GetRabatt(pstrRabattgruppe As String, ByRef prefstrErrMsg As String) As Double

        prefstrErrMsg = ""

        Dim tmpRabatt As Double = 0

        Try
            Dim tmpFirmenRabattRepo As New FirmenRabattRepository(AppSettings.DataAccess)

            Dim tmpFirmenrabatt As FirmenRabatt

            tmpFirmenrabatt = tmpFirmenRabattRepo.GetByLieferantNrRabattgruppe(AppSettings.LieferantNr, pstrRabattgruppe, prefstrErrMsg)

            If Not IsNothing(tmpFirmenrabatt) Then

                tmpRabatt = tmpFirmenrabatt.Rabatt

            End If


        Catch ex As Exception

            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

        End Try

        Return tmpRabatt

    End Function

    ''' <summary>
    ''' Builds an ArtikelStammdaten from one Datanorm article, or returns Nothing on an exception.
    ''' Lookup errors do not stop it: they are collected in prefstrProtokoll while the result is
    ''' still built.
    ''' </summary>
    Public Shared Function ArtikelPSatzAufbereiten(pDatanormArtikel As DatanormObjektArtikel, pdtBearbeitetWann As DateTime, ByRef prefstrProtokoll As String) As ArtikelStammdaten

        prefstrProtokoll = String.Empty

        Try
            Dim strErrMsg As String = String.Empty

            ' The stored article number is the Datanorm prefix from AppSettings followed by the
            ' line's number, so lookups and updates use the prefixed form.
            Dim strArtikelNr As String = AppSettings.DatanormKz & pDatanormArtikel.ArtikelNr
            Dim dblBruttoPreis As Double = 0
            Dim dblNettoPreis As Double = 0
            Dim Rabatt As Double = 0
            Dim dblNettoEK As Double = 0


            ' With neither price given, the stored NettoEK is kept, and since both local prices
            ' stay 0, no case below changes it. If only one price is given, the other counts as 0.
            If pDatanormArtikel.NettoPreis Is Nothing And pDatanormArtikel.BruttoPreis Is Nothing Then

                dblNettoEK = GetArtikelNettoEK(strArtikelNr, strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    prefstrProtokoll = strErrMsg
                End If

            Else

                dblBruttoPreis = pDatanormArtikel.BruttoPreis.GetValueOrDefault()
                dblNettoPreis = pDatanormArtikel.NettoPreis.GetValueOrDefault()


            End If

            ' RabattKZ 0 takes the discount from the company table by discount group; any other
            ' value uses the line's own discount.
            If pDatanormArtikel.RabattKZ = 0 Then

                Rabatt = GetRabatt(pDatanormArtikel.RabattGruppe, strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    ' A second message is joined to the first with " / ".
                    prefstrProtokoll = If(String.IsNullOrEmpty(prefstrProtokoll), strErrMsg, prefstrProtokoll & " / " & strErrMsg)
                End If

            Else

                Rabatt = CDbl(pDatanormArtikel.Rabatt)

            End If


            ' The first true case wins. With both prices, the discount is recomputed: brutto 100
            ' and netto 80 give discount 20 and NettoEK 80. With netto only, NettoEK is the net
            ' price and the discount stays as found above. With brutto only, brutto 100 and
            ' discount 15 give NettoEK 85. With both 0, no case applies.
            Select Case True

                Case dblBruttoPreis <> 0 And dblNettoPreis <> 0

                    Rabatt = ((dblBruttoPreis - dblNettoPreis) / dblBruttoPreis) * 100
                    dblNettoEK = dblNettoPreis

                Case dblBruttoPreis = 0 And dblNettoPreis <> 0

                    dblNettoEK = dblNettoPreis


                Case dblBruttoPreis <> 0 And dblNettoPreis = 0

                    dblNettoEK = dblBruttoPreis * (1 - (Rabatt / 100))

            End Select

            With pDatanormArtikel

                ' Lagerpreis equals NettoEK and Festpreis is reset to 0; every article of one run
                ' gets the same timestamp.
                Return New ArtikelStammdaten With {
                        .ArtikelNr = strArtikelNr,
                        .NettoEK = dblNettoEK,
                        .Lagerpreis = dblNettoEK,   'NettoEK
                        .Rabattgruppe = pDatanormArtikel.RabattGruppe,
                        .Rabatt = Rabatt,
                        .Streckenpreis = pDatanormArtikel.StreckenPreis,
                        .Festpreis = 0,
                        .GeändertWer = "DATANORM4 (DATPREIS)",
                        .GeändertWann = pdtBearbeitetWann
                        }

            End With


        Catch ex As Exception
            prefstrProtokoll = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs one SQL statement for the action UPDATE. It copies NettoEK, Rabattgruppe and Rabatt
    ''' from the article master table to the supplier data table for the same ArtikelNr. Only master
    ''' rows with the given DatanormSatzArt and one supplier are affected, and Änderung is stamped
    ''' with the run's time. Errors come back through prefstrErrMsg.
    ''' </summary>
    Public Shared Sub UpdateLieferantendaten(pstrLieferantNr As String,
                                      pstrAktionInDB As String,
                                      pstrSatzArt As String,
                                      pdtBearbeitetWann As DateTime,
                                      ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""

        Try

            Dim strErrMsg As String = String.Empty

            Dim strStatement As String = String.Empty

            Dim dbAccess = AppSettings.DataAccess

            Dim dictParameters As Dictionary(Of String, Object)

            Select Case pstrAktionInDB

                Case "UPDATE"

                    strStatement = $"update b Set b.nettoek=a.NettoEK, b.rabattgruppe=a.rabattgruppe, b.rabatt=a.rabatt, b.Änderung=@Aenderung FROM {dbAccess.GetTableName("SArtik", "Stammdaten")} as a " &
                    $"inner Join {dbAccess.GetTableName("SArtik", "Lieferantendaten")} as b On a.ArtikelNr=b.ArtikelNr " &
                    "Where a.DatanormSatzArt = @DatanormSatzArt and b.LieferantenNr=@LieferantenNr"

            End Select

            dictParameters = New Dictionary(Of String, Object) From {
                {"Aenderung", pdtBearbeitetWann},
                {"DatanormSatzArt", pstrSatzArt},
                {"LieferantenNr", pstrLieferantNr}
            }

            dbAccess.DBNonQuery("SArtik", strStatement, dictParameters)

        Catch ex As Exception

            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

        End Try

    End Sub

    ''' <summary>
    ''' Resets DatanormSatzArt to an empty string on every master row that carries the given mark,
    ''' so the next run starts with no marked rows.
    ''' </summary>
    Public Shared Sub ArtikelStammdatenBereinigen(pstrSatzArt As String, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""

        Try
            Dim strStatement As String = String.Empty

            Dim dbAccess = AppSettings.DataAccess

            Dim strTable As String = dbAccess.GetTableName("SArtik", "Stammdaten")

            strStatement = $"Update {strTable} SET DatanormSatzArt = '' WHERE DatanormSatzArt=@DatanormSatzArt"

            Dim dictParameters As New Dictionary(Of String, Object) From {
                {"DatanormSatzArt", pstrSatzArt}
            }

            dbAccess.DBNonQuery("SArtik", strStatement, dictParameters)

        Catch ex As Exception

            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the whole text table with the given texts. If deleting fails, nothing is inserted,
    ''' the old texts remain and the function returns False. A failed insert is logged with its
    ''' TextNr and the loop continues, and the result is still True. Messages are appended to the
    ''' caller's list.
    ''' </summary>
    Public Shared Function LangtexteInTabelleEinfuegen(pTexte As List(Of Einfuegetexte), ByRef prefstrProtokoll As List(Of String)) As Boolean

        Dim strErrMsg As String = String.Empty
        Dim strProtokoll As String = String.Empty

        Try
            Dim tmpEinfuegetexteRepo As New EinfuegetexteRepository(AppSettings.DataAccess)

            tmpEinfuegetexteRepo.DeleteAll(strErrMsg)

            If Not String.IsNullOrEmpty(strErrMsg) Then
                strProtokoll = $"FEHLER: Texte konnten nicht gelöscht werden"
                prefstrProtokoll.Add(strProtokoll)
                Return False
            End If

            For Each txt As Einfuegetexte In pTexte

                strErrMsg = ""
                strProtokoll = ""

                tmpEinfuegetexteRepo.Insert(txt, strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strProtokoll = $"FEHLER: {txt.TextNr}: konnte nicht eingefügt werden"
                    prefstrProtokoll.Add(strProtokoll)
                End If

            Next

            Return True

        Catch ex As Exception

            strProtokoll = ErrorHelper.GetErrMsg(ex, False)
            prefstrProtokoll.Add(strProtokoll)
            Return False

        End Try

    End Function

End Class

End Namespace
