' Manages the phase sets in Plan_BZP_Bauphasen that rows in Plan_Projektdaten share through a
' common BZPGUID. BZPGUID_GetPrjStichtag looks up the GUID that a project and repair flag use on
' one key date. BZPGUID_Add creates a first phase for a GUID that has none yet. BZPGUID_Delete
' removes, keeps or splits a GUID's phases, depending on which key dates still refer to it
' compared with AppSettings.SelectedDate. Each method opens its own connection, binds string
' values through ParameterHinzufuegen, shows any exception in an error dialog and closes the
' connection in Finally.
Imports System.Data.SqlClient

Public Class BZPInterface


    ''' <summary>
    ''' Returns True when phases already exist for the GUID and False after inserting a new one.
    ''' When an exception is shown, the function also returns the Boolean default False, so the
    ''' result alone does not distinguish an insert from a failure.
    ''' </summary>
    Public Shared Function BZPGUID_Add(pstrBZPGUID As String, pstrPrjNr As String, pbolReparatur As Boolean, pstrBezeichnung As String) As Boolean
        Dim objSqlConnection As SqlConnection
        Dim objSqlCommand As SqlClient.SqlCommand
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter
        Dim objDataSet As DataSet
        Dim strSql As String

        Try
            objSqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            objSqlConnection.Open()

            objSqlCommand = New SqlClient.SqlCommand("SELECT * FROM Plan_BZP_Bauphasen WHERE (BZPGUID = @BZPGUID)", objSqlConnection)
            ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
            objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
            objDataSet = New DataSet
            objSqlDataAdapter.Fill(objDataSet)

            ' Only a GUID without any phase row gets a new phase; an existing GUID is left
            ' untouched.
            If objDataSet.Tables(0).Rows.Count = 0 Then

                ' Phase numbers are counted per project and repair flag, not per GUID, so the new
                ' phase continues the project's numbering.
                strSql = "SELECT MAX(Bauphase) as BauphaseMax from Plan_BZP_Bauphasen where PrjNr = @PrjNr AND Reparatur = '" & IIf(pbolReparatur, "TRUE", "FALSE") & "'"
                objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                ParameterHinzufuegen(objSqlCommand, "@PrjNr", pstrPrjNr)
                objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
                objDataSet = New DataSet

                objSqlDataAdapter.Fill(objDataSet)
                ' MAX over no matching rows yields one row holding NULL, which becomes 0 here. For
                ' example, a project without phases gets phase 1, and one whose highest phase is 4
                ' gets phase 5.
                Dim intBauphaseMax As Integer = 0
                If objDataSet.Tables(0).Rows.Count > 0 Then
                    If Not IsDBNull(objDataSet.Tables(0).Rows(0)("BauphaseMax")) Then
                        intBauphaseMax = CInt(objDataSet.Tables(0).Rows(0)("BauphaseMax"))
                    Else
                        intBauphaseMax = 0
                    End If
                End If

                strSql = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Reparatur, BZPGUID, Dauer, MitarbeiterAnzahl, Aufwand, Beginn"
                strSql = strSql & ", PA_Index, KO_Index"
                strSql = strSql & ") VALUES("
                ' The new phase starts with duration 1, no staff and no effort. Beginn is embedded
                ' as text in dd.MM.yyyy form, giving '01.01.2000'.
                strSql = strSql & "@PrjNr, " & (intBauphaseMax + 1).ToString & ", @Bezeichnung, '" & If(pbolReparatur, "TRUE", "FALSE") & "', @BZPGUID, 1, 0, 0, '" & New Date(2000, 1, 1).ToString("dd.MM.yyyy") & "'"
                strSql = strSql & ", 0, 0"
                strSql = strSql & ")"

                objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                ParameterHinzufuegen(objSqlCommand, "@PrjNr", pstrPrjNr)
                ParameterHinzufuegen(objSqlCommand, "@Bezeichnung", pstrBezeichnung)
                ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
                objSqlCommand.ExecuteNonQuery()

                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            ' Closes the connection only if it was opened; all three public methods end with this
            ' same pattern.
            If objSqlConnection.State = ConnectionState.Open Then
                objSqlConnection.Close()
                objSqlConnection = Nothing
            End If

        End Try
    End Function


    ''' <summary>
    ''' Returns True only when no Plan_Projektdaten row references the GUID and its phases were
    ''' deleted directly. Otherwise it returns False, even when the recursive call at the end
    ''' deleted them. An exception is shown in a dialog and also yields False.
    ''' </summary>
    Public Shared Function BZPGUID_Delete(pstrBZPGUID As String) As Boolean
        Dim objSqlConnection As SqlConnection
        Dim objSqlCommand As SqlClient.SqlCommand
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter
        Dim objDataSet As DataSet
        Dim strSql As String = String.Empty

        Try
            objSqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            objSqlConnection.Open()

            'Wird noch irgendwann im alten oder neuem Stichtag ein GUID verwendet?
            objSqlCommand = New SqlClient.SqlCommand("SELECT BZPGUID, PrjNr, Reparatur, Datum FROM Plan_Projektdaten WHERE (BZPGUID = @BZPGUID)", objSqlConnection)
            ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
            objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
            objDataSet = New DataSet
            objSqlDataAdapter.Fill(objDataSet)

            If objDataSet.Tables(0).Rows.Count = 0 Then
                'Keine Verwendung des GUID mehr vorhanden
                'Löschen der Bauphasen
                strSql = "DELETE from Plan_BZP_Bauphasen WHERE BZPGUID = @BZPGUID"
                objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
                objSqlCommand.ExecuteNonQuery()

                Return True
            End If

            ' A GUID can be shared by several key dates, so each referencing row sets one of three
            ' flags by comparing its Datum with AppSettings.SelectedDate.
            Dim bolVerwendungInAltemStichtag As Boolean = False
            Dim bolVerwendungInGleichemStichtag As Boolean = False
            Dim bolVerwendungInNeuemStichtag As Boolean = False

            For Each objRow As DataRow In objDataSet.Tables(0).Rows
                If objRow("Datum") < AppSettings.SelectedDate Then
                    bolVerwendungInAltemStichtag = True
                ElseIf objRow("Datum") = AppSettings.SelectedDate Then
                    bolVerwendungInGleichemStichtag = True
                ElseIf objRow("Datum") > AppSettings.SelectedDate Then
                    bolVerwendungInNeuemStichtag = True
                End If
            Next

            ' Project number and repair flag are read from the first referencing row only, and the
            ' MAX query and renumbering below rely on them.
            Dim strPrjNr As String = CStr(objDataSet.Tables(0).Rows(0)("PrjNr"))
            Dim bolReparatur As Boolean = Common.VB.Classes.DataAccess.CBool(objDataSet.Tables(0).Rows(0)("Reparatur"))

            'Wo GUID im neuen Stichtag noch verwendet wird, müssen Bauphasen für diesen Stichtag duplziert werden
            If Not bolVerwendungInGleichemStichtag Then
                If bolVerwendungInNeuemStichtag Then
                    ' Rows dated after SelectedDate get their own GUID, so their phases can change
                    ' independently of the phases still used at or before SelectedDate.
                    Dim strNeuesGUID As String = Guid.NewGuid.ToString

                    'Projektdaten anpassen
                    strSql = "UPDATE Plan_Projektdaten SET BZPGUID = '" & strNeuesGUID & "' WHERE BZPGUID = @BZPGUID AND Datum > '" & AppSettings.SelectedDate.ToString & "'"
                    objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                    ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
                    objSqlCommand.ExecuteNonQuery()

                    'Bauphasen duplizieren
                    strSql = "INSERT INTO Plan_BZP_Bauphasen (BZPGUID, PrjNr, Bauphase, Bezeichnung, Dauer, MitarbeiterAnzahl, Aufwand, Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, FahrzeugeMaschinen, Bemerkung, UnterbrechungGUID, SamstagArbeit, Fremdleistung, Reparatur, PA_Index, KO_Index) SELECT '" & strNeuesGUID & "' AS Expr1, PrjNr, 1, Bezeichnung, Dauer, MitarbeiterAnzahl, Aufwand, Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, FahrzeugeMaschinen, Bemerkung, UnterbrechungGUID, SamstagArbeit, Fremdleistung, Reparatur, PA_Index, KO_Index FROM Plan_BZP_Bauphasen AS Plan_BZP_Bauphasen_1 WHERE (BZPGUID = @BZPGUID)"
                    objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                    ParameterHinzufuegen(objSqlCommand, "@BZPGUID", pstrBZPGUID)
                    objSqlCommand.ExecuteNonQuery()

                    ' This MAX runs after the copy, so it sees the copied rows at 1 as well as the
                    ' project's existing numbers. For example, existing phases up to 3 make the
                    ' copies phase 4.
                    strSql = "SELECT MAX(Bauphase) as BauphaseMax from Plan_BZP_Bauphasen where PrjNr = @PrjNr AND Reparatur = '" & If(bolReparatur, "TRUE", "FALSE") & "'"
                    objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                    ParameterHinzufuegen(objSqlCommand, "@PrjNr", strPrjNr)
                    objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)

                    objDataSet = New DataSet
                    objSqlDataAdapter.Fill(objDataSet)
                    Dim intBauphaseMax As Integer = 0
                    ' No row count check is needed here, because MAX without GROUP BY returns
                    ' exactly one row, holding NULL when nothing matches.
                    If Not IsDBNull(objDataSet.Tables(0).Rows(0)("BauphaseMax")) Then
                        intBauphaseMax = CInt(objDataSet.Tables(0).Rows(0)("BauphaseMax"))
                    End If

                    ' Every copied row receives the same number and the name 'Bauphase-' plus that
                    ' number, for example 'Bauphase-4'.
                    strSql = "UPDATE Plan_BZP_Bauphasen SET Bauphase = " & (intBauphaseMax + 1).ToString & ", Bezeichnung = 'Bauphase-" & (intBauphaseMax + 1).ToString & "' WHERE BZPGUID = '" & strNeuesGUID & "'"
                    objSqlCommand = New SqlClient.SqlCommand(strSql, objSqlConnection)
                    objSqlCommand.ExecuteNonQuery()
                End If
            End If

            'Wo GUID im alten Stichtag noch verwendet wird, müssen die Bauphasen so bleiben
            'Wenn Verwendung nur im aktuellen Stichtag bleibt GUID erhalten --> ansonsten GUID löschen
            If Not bolVerwendungInAltemStichtag AndAlso Not bolVerwendungInGleichemStichtag Then
                BZPGUID_Delete(pstrBZPGUID)
            End If

            Return False

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If objSqlConnection.State = ConnectionState.Open Then
                objSqlConnection.Close()
                objSqlConnection = Nothing
            End If

        End Try
    End Function


    ''' <summary>
    ''' Returns the BZPGUID of the first Plan_Projektdaten row matching the key date, project and
    ''' repair flag. It returns String.Empty when nothing matches and Nothing when an exception was
    ''' shown. The date is compared as dd.MM.yyyy text.
    ''' </summary>
    Public Shared Function BZPGUID_GetPrjStichtag(pdatStichtag As Date, pstrPrjNr As String, pbolReparatur As Boolean) As String
        Dim objSqlConnection As SqlConnection
        Dim objSqlCommand As SqlClient.SqlCommand
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter
        Dim objDataSet As DataSet
        Dim strGUID As String = String.Empty

        Try
            objSqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            objSqlConnection.Open()

            objSqlCommand = New SqlClient.SqlCommand("SELECT BZPGUID FROM Plan_Projektdaten WHERE (Datum = '" & pdatStichtag.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr AND Reparatur = '" & IIf(pbolReparatur, "TRUE", "FALSE") & "')", objSqlConnection)
            ParameterHinzufuegen(objSqlCommand, "@PrjNr", pstrPrjNr)
            objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
            objDataSet = New DataSet
            objSqlDataAdapter.Fill(objDataSet)

            If objDataSet.Tables(0).Rows.Count > 0 Then
                strGUID = CStr(objDataSet.Tables(0).Rows(0)("BZPGUID"))
            End If

            Return strGUID

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If objSqlConnection.State = ConnectionState.Open Then
                objSqlConnection.Close()
                objSqlConnection = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' A Nothing value is bound as an empty string, so AddWithValue always receives a String and
    ''' infers a string parameter type.
    ''' </summary>
    Private Shared Sub ParameterHinzufuegen(pobjSqlCommand As SqlClient.SqlCommand, pstrName As String, pstrWert As String)
        pobjSqlCommand.Parameters.AddWithValue(pstrName, If(pstrWert, String.Empty))
    End Sub

End Class
