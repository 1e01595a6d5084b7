' Writes master data (vehicles and machines, project kinds, employees, crews and construction
' phases) to SQL Server through ADO.NET SqlClient. Each method opens its own connection from
' AppSettings.ConnectionString_SQLClient, runs one or more commands and closes the connection, so
' methods share no state and can be called in any order. On any exception a method closes the
' connection, shows the error with CdMsgBox.ShowErr and returns normally, so callers receive no
' failure signal. Only SetDataKolonne wraps its statements in a transaction; in the other methods
' each statement commits on its own, so a failing later statement leaves earlier ones applied.
' Delete methods remove a master row and then delete or re-point the rows that refer to it.
Imports DataObjects
Imports System.Linq
Imports Telerik.Windows.Controls
Imports System.Data.SqlClient
Imports CommonPlanBZP
Imports Common.VB
Imports Common.VB.Dialogs


Namespace BZPData
Partial Public Class ProjektData


    ''' <summary>
    ''' Replaces the whole Plan_KOLONNE table with AppSettings.Kolonnen. An empty list leaves the
    ''' table empty. Only index, both names and colour are written, so other columns of the old rows
    ''' are not kept.
    ''' </summary>
    Public Shared Function SetDataKolonne()
        ' Starts as Nothing so the Catch block can tell whether a connection object exists before
        ' closing it.
        Dim sqlConn As SqlConnection = Nothing
        Try
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' Every command below must be given sqlTrans, because SqlClient refuses to execute a
            ' command on a connection with a pending local transaction unless the command is
            ' enlisted in it.
            Dim sqlTrans As SqlTransaction = sqlConn.BeginTransaction()
            ' Deleting first means the loop writes the current list rather than merging it with
            ' stored rows. An error during the loop rolls back the delete and the rows inserted so far.
            Dim SQLStr As String = "DELETE FROM Plan_KOLONNE"
            Dim SqlComm As SqlCommand = New SqlCommand(SQLStr, sqlConn, sqlTrans)
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            ' KO_Index is taken from each object as it is and is not checked here, so two list
            ' entries with the same index are both inserted unless a table constraint rejects the
            ' second.
            For Each objKolonne As Kolonne In AppSettings.Kolonnen
                SQLStr = "INSERT INTO Plan_KOLONNE (KO_INDEX, BEZEICHNUNG, KURZBEZEICHNUNG, Farbe) VALUES (@KO_Index, @Bezeichnung, @KurzBezeichnung, @Farbe) "
                SqlComm = New SqlCommand(SQLStr, sqlConn, sqlTrans)
                SqlComm.Parameters.AddWithValue("@KO_Index", objKolonne.KO_Index)
                ' AddWithValue with Nothing leaves the parameter without a value and the command
                ' fails, so a missing name is written as an empty string instead.
                SqlComm.Parameters.AddWithValue("@Bezeichnung", If(objKolonne.Bezeichnung, String.Empty))
                SqlComm.Parameters.AddWithValue("@KurzBezeichnung", If(objKolonne.KurzBezeichnung, String.Empty))
                ' The colour is stored as the text that MediaColor.ToString returns, and the
                ' empty-string fallback applies only if that call returns Nothing.
                SqlComm.Parameters.AddWithValue("@Farbe", If(objKolonne.MediaColor.ToString, String.Empty))
                retVal = SqlComm.ExecuteNonQuery()
            Next

            ' Reached only after every insert succeeded. If an exception occurs earlier, the
            ' transaction is never committed, and closing the connection in Catch rolls back the
            ' delete and all inserts.
            sqlTrans.Commit()
            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            ' The function has no return type and never assigns a result, so it returns Nothing
            ' both after success and after an error.
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Removes a vehicle or machine together with every project-data row assigned to it; those rows
    ''' are deleted, not reassigned.
    ''' </summary>
    Public Shared Sub DeleteFahrzeugMaschine(pintFMIndex As Integer)
        Dim sqlConn As SqlConnection = Nothing
        Try
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' The Integer is placed into the SQL text directly, for example 7 gives "DELETE FROM
            ' Plan_Fahrzeuge_Maschinen WHERE FM_Index = 7".
            Dim strSQL As String = "DELETE FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index = " & pintFMIndex.ToString
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            ' Runs as a separate command with no transaction, so if it fails the vehicle row from
            ' the first delete is already gone.
            strSQL = "DELETE FROM Plan_Projektdaten WHERE FM_Index = " & pintFMIndex.ToString
            SqlComm = New SqlCommand(strSQL, sqlConn)
            retVal = SqlComm.ExecuteNonQuery()

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a project kind and moves every construction phase that used it back to PA_INDEX 0,
    ''' the same value InsertBauphasen writes for new phases.
    ''' </summary>
    Public Shared Sub DeleteProjektart(pintPAIndex As Integer)
        Dim sqlConn As SqlConnection = Nothing
        Try
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            Dim strSQL As String = "DELETE FROM Projek_Arten WHERE PA_Index = " & pintPAIndex.ToString
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            ' Phases are kept, not deleted; only their kind reference is reset.
            strSQL = "UPDATE Plan_BZP_Bauphasen SET PA_INDEX = 0 WHERE PA_Index = " & pintPAIndex.ToString
            SqlComm = New SqlCommand(strSQL, sqlConn)
            retVal = SqlComm.ExecuteNonQuery()

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes an employee by Nummer and keeps that employee's planning rows by handing them to
    ''' number '9999'.
    ''' </summary>
    Public Shared Sub DeleteMitarbeiter(pstrNummer As String)
        Dim sqlConn As SqlConnection = Nothing
        Try
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            Dim strSQL As String = "DELETE FROM SMitarb_Stammdaten WHERE Nummer = @Nummer"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            ' A Nothing number becomes an empty string, so the delete then targets rows whose
            ' Nummer is empty.
            SqlComm.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            ' For example, after deleting employee '12', every Plan_Projektdaten row with Nummer
            ' '12' now carries '9999'. The master row is already deleted if this update fails.
            strSQL = "UPDATE Plan_Projektdaten SET Nummer = '9999' WHERE Nummer = @Nummer"
            SqlComm = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            retVal = SqlComm.ExecuteNonQuery()

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a crew and all its membership links; the employees themselves stay in
    ''' SMitarb_Stammdaten.
    ''' </summary>
    Public Shared Sub DeleteKolonne(pintKOIndex As Integer)
        Dim sqlConn As SqlConnection = Nothing
        Try
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            Dim strSQL As String = "DELETE FROM Plan_Kolonne WHERE KO_Index = " & pintKOIndex.ToString
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            strSQL = "DELETE FROM Plan_Kolonne_Mitarbeiter WHERE KO_Index = " & pintKOIndex.ToString
            SqlComm = New SqlCommand(strSQL, sqlConn)
            retVal = SqlComm.ExecuteNonQuery()

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' FM_Index comes from the caller and is not generated here.
    ''' </summary>
    Public Shared Sub InsertFahrzeugMaschine(pFahrzeugMaschine As FahrzeugMaschine)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            ' The cleaned name is written back into the caller's object before the connection
            ' opens, so the caller sees the change even if the insert then fails.
            pFahrzeugMaschine.Bezeichnung = RemoveSonderzeichen(pFahrzeugMaschine.Bezeichnung)
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()

            ' Anzeigen is put into the SQL text as the string 'true' or 'false' rather than passed
            ' as a parameter; SQL Server converts these strings when the target column is bit.
            strSQL = "INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Anzeigen, Bezeichnung) VALUES (@FM_Index, '" & IIf(pFahrzeugMaschine.Anzeigen, "true", "false") & "', @Bezeichnung)"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@FM_Index", pFahrzeugMaschine.FM_Index)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pFahrzeugMaschine.Bezeichnung, String.Empty))
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Sub InsertProjektart(pProjektart As ProjektArt)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            ' As in InsertFahrzeugMaschine, the cleaned name replaces the value in the passed
            ' object.
            pProjektart.Bezeichnung = RemoveSonderzeichen(pProjektart.Bezeichnung)
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' The colour is stored as its ToString text, the same form SetDataKolonne and
            ' InsertKolonne write, so all colour columns can be read back the same way.
            Dim strFarbe As String = pProjektart.MediaColor.ToString
            strSQL = "INSERT INTO Projek_Arten (PA_Index, Bezeichnung, Farbe) VALUES (@PA_Index, @Bezeichnung, @Farbe)"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@PA_Index", pProjektart.PA_Index)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pProjektart.Bezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@Farbe", If(strFarbe, String.Empty))
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' For each phase, inserts one Plan_BZP_Bauphasen row and then one Plan_Projektdaten row per
    ''' employee number listed in MitarbeiterNachkalk. A GUID links each phase to its rows.
    ''' </summary>
    Public Shared Sub InsertBauphasen(pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase))
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            For Each objBauphase In pBauphasen
                ' A fresh GUID for each phase becomes the phase's BZPGUID and is repeated in each
                ' of its Plan_Projektdaten rows, which is the only link between them.
                Dim strGUID As String = Guid.NewGuid.ToString
                strSQL = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, VorgängerBauphase, "
                strSQL = strSQL & "Verzug, MitarbeiterNachkalk, Bemerkung, Reparatur, BZPGUID, PA_Index, KO_Index) "
                strSQL = strSQL & "VALUES (@PrjNr, @Bauphase, @Bezeichnung, "
                strSQL = strSQL & "@Dauer, @MitarbeiterAnzahl, @Aufwand, @Beginn, "
                ' VorgängerBauphase, Verzug, PA_Index and KO_Index are fixed at 0, so a new phase
                ' starts with no predecessor, no delay, no project kind and no crew.
                strSQL = strSQL & "0, 0, @MitarbeiterNachkalk, @Bemerkung, @Reparatur, @BZPGUID, 0, 0)"
                Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
                SqlComm.Parameters.AddWithValue("@PrjNr", If(objBauphase.PrjNr, String.Empty))
                SqlComm.Parameters.AddWithValue("@Bauphase", objBauphase.Bauphase)
                SqlComm.Parameters.AddWithValue("@Bezeichnung", If(objBauphase.Bezeichnung, String.Empty))
                SqlComm.Parameters.AddWithValue("@Dauer", objBauphase.Dauer)
                SqlComm.Parameters.AddWithValue("@MitarbeiterAnzahl", objBauphase.MitarbeiterAnzahl)
                SqlComm.Parameters.AddWithValue("@Aufwand", objBauphase.Aufwand)
                ' The start date is sent as text in the form day, month and four-digit year
                ' separated by dots, not as a date parameter; Datum below uses the same form.
                SqlComm.Parameters.AddWithValue("@Beginn", objBauphase.Beginn.ToString("dd.MM.yyyy"))
                SqlComm.Parameters.AddWithValue("@MitarbeiterNachkalk", If(objBauphase.MitarbeiterNachkalk, String.Empty))
                SqlComm.Parameters.AddWithValue("@Bemerkung", If(objBauphase.Bemerkung, String.Empty))
                ' Reparatur is stored as its ToString text, and each project-data row below
                ' repeats the same value.
                SqlComm.Parameters.AddWithValue("@Reparatur", objBauphase.Reparatur.ToString)
                SqlComm.Parameters.AddWithValue("@BZPGUID", strGUID)
                Dim retval = SqlComm.ExecuteNonQuery

                'Mitarbeiter(innen) Nachkalkulation hinzufügen
                Dim strNum() As String = If(objBauphase.MitarbeiterNachkalk, String.Empty).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                ' Splitting on ';' with RemoveEmptyEntries turns "12;;34;" into "12" and "34",
                ' giving two rows. An empty or Nothing list gives no rows.
                For Each item In strNum
                    Dim strGUIDProjektdaten As String = Guid.NewGuid.ToString
                    ' This value is placed into the Typ column, so every row written here gets Typ
                    ' 0.
                    Dim intBL As Integer = 0

                    ' Each generated row is dated at the phase start and has FM_Index 0, Dauer 3,
                    ' BL and TL 'FALSE', VM and NM 'TRUE' and an empty Bezeichnung.
                    strSQL = "INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur) "
                    strSQL = strSQL & "VALUES (@GUID, @PrjNr, @Datum, 0, @Nummer, 3, 'FALSE', 'FALSE', 'TRUE', 'TRUE', " & intBL.ToString & ", "
                    strSQL = strSQL & "@BZPGUID, '', @Reparatur)"
                    SqlComm = New SqlCommand(strSQL, sqlConn)
                    SqlComm.Parameters.AddWithValue("@GUID", strGUIDProjektdaten)
                    SqlComm.Parameters.AddWithValue("@PrjNr", If(objBauphase.PrjNr, String.Empty))
                    SqlComm.Parameters.AddWithValue("@Datum", objBauphase.Beginn.ToString("dd.MM.yyyy"))
                    SqlComm.Parameters.AddWithValue("@Nummer", If(item, String.Empty))
                    SqlComm.Parameters.AddWithValue("@BZPGUID", strGUID)
                    SqlComm.Parameters.AddWithValue("@Reparatur", objBauphase.Reparatur.ToString)
                    retval = SqlComm.ExecuteNonQuery
                Next
            Next
            ' All phases share one connection but no transaction. An exception part-way through
            ' leaves the earlier phases and their rows stored and skips the remaining phases.
            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new employee with fixed defaults; unlike UpdateMitarbeiter, an entry date is
    ''' required.
    ''' </summary>
    Public Shared Sub InsertMitarbeiter(pMitarbeiter As Mitarbeiter)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' The connection is already open here; if DatumEintritt holds no value, reading .Value
            ' throws, the Catch closes the connection and nothing is inserted.
            Dim DatumEintritt As Date = pMitarbeiter.DatumEintritt.Value
            pMitarbeiter.Name1 = RemoveSonderzeichen(pMitarbeiter.Name1)
            strSQL = "INSERT INTO SMitarb_Stammdaten (Nummer, Personalnummer, Name1, Status, DatumEintritt, Aktiv, ExportLohn, Kirchensteuer) "
            ' @Nummer fills both Nummer and Personalnummer, so both start out equal. Aktiv,
            ' ExportLohn and Kirchensteuer always start as 'true'.
            strSQL = strSQL & "VALUES (@Nummer, @Nummer, @Name1, @Status, @DatumEintritt, 'true', 'true', 'true')"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@Nummer", If(pMitarbeiter.Nummer, String.Empty))
            SqlComm.Parameters.AddWithValue("@Name1", If(pMitarbeiter.Name1, String.Empty))
            SqlComm.Parameters.AddWithValue("@Status", pMitarbeiter.Status)
            SqlComm.Parameters.AddWithValue("@DatumEintritt", DatumEintritt.ToString("dd.MM.yyyy"))
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a crew and then links each checked employee to it.
    ''' </summary>
    Public Shared Sub InsertKolonne(pKolonne As Kolonne)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' Both names are cleaned and written back into the caller's object.
            pKolonne.Bezeichnung = RemoveSonderzeichen(pKolonne.Bezeichnung)
            pKolonne.KurzBezeichnung = RemoveSonderzeichen(pKolonne.KurzBezeichnung)
            Dim strFarbe As String = pKolonne.MediaColor.ToString
            strSQL = "INSERT INTO Plan_Kolonne (KO_Index, Bezeichnung, Kurzbezeichnung, Farbe) VALUES (@KO_Index, @Bezeichnung, @KurzBezeichnung, @Farbe)"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@KO_Index", pKolonne.KO_Index)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pKolonne.Bezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@KurzBezeichnung", If(pKolonne.KurzBezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@Farbe", If(strFarbe, String.Empty))
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            For Each objMitarbeiter As Mitarbeiter In pKolonne.Mitarbeiter
                ' Only employees marked Checked become members; unchecked entries in the list are
                ' skipped without any write.
                If objMitarbeiter.Checked Then
                    strSQL = "INSERT INTO Plan_Kolonne_Mitarbeiter (KO_Index, Nummer, Bau_Leiter, Techn_Leiter) VALUES (@KO_Index, @Nummer, 'false', 'false')"
                    SqlComm = New SqlCommand(strSQL, sqlConn)
                    SqlComm.Parameters.AddWithValue("@KO_Index", pKolonne.KO_Index)
                    SqlComm.Parameters.AddWithValue("@Nummer", If(objMitarbeiter.Nummer, String.Empty))
                    retVal = SqlComm.ExecuteNonQuery()
                End If
            Next

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Updates by FM_Index; if no row matches, nothing changes and no error is shown. Unlike
    ''' InsertFahrzeugMaschine, the name is not passed through RemoveSonderzeichen.
    ''' </summary>
    Public Shared Sub UpateFahrzeugMaschine(pFahrzeugMaschine As FahrzeugMaschine)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            strSQL = "UPDATE Plan_Fahrzeuge_Maschinen SET Bezeichnung = @Bezeichnung, Anzeigen = '" & IIf(pFahrzeugMaschine.Anzeigen, "true", "false") & "' WHERE FM_Index = @FM_Index"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pFahrzeugMaschine.Bezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@FM_Index", pFahrzeugMaschine.FM_Index)
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the crew row and then replaces its whole member list, so after a successful call the
    ''' links match exactly the checked employees.
    ''' </summary>
    Public Shared Sub UpateKolonne(pKolonne As Kolonne)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            Dim strFarbe As String = pKolonne.MediaColor.ToString

            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            strSQL = "UPDATE Plan_Kolonne SET Bezeichnung = @Bezeichnung, Kurzbezeichnung = @KurzBezeichnung, Farbe = @Farbe WHERE KO_Index = @KO_Index"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pKolonne.Bezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@KurzBezeichnung", If(pKolonne.KurzBezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@Farbe", If(strFarbe, String.Empty))
            SqlComm.Parameters.AddWithValue("@KO_Index", pKolonne.KO_Index)
            Dim retVal As Integer = SqlComm.ExecuteNonQuery()

            ' All old links are deleted before the checked ones are inserted again. Without this
            ' step, members already stored would be linked twice and unchecked members would
            ' remain linked.
            strSQL = "DELETE FROM Plan_Kolonne_Mitarbeiter WHERE KO_Index = @KO_Index"
            SqlComm = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@KO_Index", pKolonne.KO_Index)
            retVal = SqlComm.ExecuteNonQuery()
            ' A failure inside this loop leaves the crew with the links inserted so far, because
            ' the earlier delete has already taken effect.
            For Each objMitarbeiter As Mitarbeiter In pKolonne.Mitarbeiter
                If objMitarbeiter.Checked Then
                    Dim strku As String = "INSERT INTO Plan_Kolonne_Mitarbeiter (KO_Index, Nummer, Bau_Leiter, Techn_Leiter) VALUES (@KO_Index, @Nummer, 'false', 'false')"
                    SqlComm = New SqlCommand(strku, sqlConn)
                    SqlComm.Parameters.AddWithValue("@KO_Index", pKolonne.KO_Index)
                    SqlComm.Parameters.AddWithValue("@Nummer", If(objMitarbeiter.Nummer, String.Empty))
                    retVal = SqlComm.ExecuteNonQuery()
                End If
            Next

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Changes only name and colour by PA_Index; the name is not cleaned here, and a missing index
    ''' matches no row without an error.
    ''' </summary>
    Public Shared Sub UpateProjektArt(pProjektArt As ProjektArt)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            Dim strFarbe As String = pProjektArt.MediaColor.ToString
            strSQL = "UPDATE Projek_Arten SET Bezeichnung = @Bezeichnung, Farbe = @Farbe WHERE PA_Index = @PA_Index"
            Dim SqlComm As SqlCommand = New SqlCommand(strSQL, sqlConn)
            SqlComm.Parameters.AddWithValue("@Bezeichnung", If(pProjektArt.Bezeichnung, String.Empty))
            SqlComm.Parameters.AddWithValue("@Farbe", If(strFarbe, String.Empty))
            SqlComm.Parameters.AddWithValue("@PA_Index", pProjektArt.PA_Index)
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Sub UpdateMitarbeiter(pMitarbeiter As Mitarbeiter)
        Dim sqlConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            sqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlConn.Open()
            ' Created empty because the SQL text is only complete after the optional parts;
            ' CommandText and Connection are assigned just before execution.
            Dim SqlComm As SqlCommand = New SqlCommand()
            Dim strDatumEintritt As String = String.Empty
            If Not IsNothing(pMitarbeiter.DatumEintritt) Then
                strDatumEintritt = pMitarbeiter.DatumEintritt.Value.ToString("dd.MM.yyyy")
            End If
            pMitarbeiter.Name1 = RemoveSonderzeichen(pMitarbeiter.Name1)
            strSQL = "UPDATE SMitarb_Stammdaten SET Nummer = @Nummer, Personalnummer = @Nummer, Name1 = @Name1, "
            SqlComm.Parameters.AddWithValue("@Nummer", If(pMitarbeiter.Nummer, String.Empty))
            SqlComm.Parameters.AddWithValue("@Name1", If(pMitarbeiter.Name1, String.Empty))
            ' A missing entry date leaves the stored DatumEintritt unchanged.
            If Not String.IsNullOrEmpty(strDatumEintritt) Then
                strSQL = strSQL & "DatumEintritt = @DatumEintritt, "
                SqlComm.Parameters.AddWithValue("@DatumEintritt", strDatumEintritt)
            End If

            ' Exit date and birthday are handled differently: a missing exit date clears the
            ' column to NULL, while a missing birthday keeps the stored value.
            If Not IsNothing(pMitarbeiter.DatumAustritt) Then
                Dim DatumAustritt As Date = pMitarbeiter.DatumAustritt
                strSQL = strSQL & "DatumAustritt = @DatumAustritt, "
                SqlComm.Parameters.AddWithValue("@DatumAustritt", DatumAustritt.ToString("dd.MM.yyyy"))
            Else
                strSQL = strSQL & "DatumAustritt = NULL, "
            End If

            If Not IsNothing(pMitarbeiter.Geburtstag) Then
                Dim Geburtstag As Date = pMitarbeiter.Geburtstag
                strSQL = strSQL & "Geburtstag = @Geburtstag, "
                SqlComm.Parameters.AddWithValue("@Geburtstag", Geburtstag.ToString("dd.MM.yyyy"))
            End If
            ' Aktiv goes into the SQL text as the string 'true' or 'false', like Anzeigen for
            ' vehicles.
            strSQL = strSQL & "Aktiv = '" & IIf(pMitarbeiter.Aktiv, "true", "false") & "', "

            ' Status is always the last assignment, so every optional part above can end with ", "
            ' and the SET list never ends with a trailing comma.
            strSQL = strSQL & "Status = @Status"
            SqlComm.Parameters.AddWithValue("@Status", pMitarbeiter.Status)
            strSQL = strSQL & " WHERE RecordNr = @RecordNr"
            SqlComm.Parameters.AddWithValue("@RecordNr", pMitarbeiter.RecordNr)
            SqlComm.CommandText = strSQL
            SqlComm.Connection = sqlConn
            Dim retval = SqlComm.ExecuteNonQuery

            sqlConn.Close()
            sqlConn = Nothing

        Catch ex As Exception
            If sqlConn IsNot Nothing Then sqlConn.Close()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
