' Reads, saves and deletes letter texts, closing texts and cover-page texts, plus text modules, in
' either a JET database through OleDb or a SQL Server database. The shared AppSettings values
' StartTyp, Kategorie, Quelle and DatabaseTyp decide which tables and columns are used. A text
' exists either as a standard entry in a lookup table keyed by a search term, or as a
' record-specific copy held in one column of the project, supplement, repair, subcontractor or
' order record named by PrjRepNr. GetDataSourceTexte merges both kinds into one sorted list,
' SetDataAnschreibenSchlusstext writes a text back in the layout that reader parses, and
' DeleteDataAnschreibenSchlusstext removes or blanks it. AppSettings must be filled before any
' call, and every method catches its own exceptions and shows them in a message box instead of
' rethrowing.
Imports TXTextControl
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Telerik.Windows.Controls
Imports System.Web
Imports System.Data
Imports DataTable = System.Data.DataTable
Imports System.Windows
Imports System.Globalization.CultureInfo

''' <summary>
''' Holds only shared methods and no fields. Everything it reads comes from AppSettings and the
''' arguments, and AppSettings.KundeNr and KundenArt are the only settings it writes back.
''' </summary>
Friend Class DataSource

    ''' <summary>
    ''' Removes the text described by pDataRTFText. For a record-specific text (Projektspezifisch
    ''' True) no row is deleted: the text column of the current record is overwritten with an empty
    ''' string, and for orders the search-term column too. The next GetDataSourceTexte then finds
    ''' nothing in that record and adds no record-specific entry. For a standard text every row of
    ''' the lookup table whose key equals pDataRTFText.Suchbegriff is deleted. The table and column
    ''' come only from AppSettings, not from pDataRTFText.Typ.
    ''' </summary>
    Public Shared Sub DeleteDataAnschreibenSchlusstext(pDataRTFText As RTFText)
        ' Diese Methode löscht ein Anschreiben/Schlusstext/Deckblatt aus der Datenquelle
        Dim strSelect As String = String.Empty
        Try
            If IsNothing(pDataRTFText) Then Exit Sub
            ' Never reassigned. These empty strings are the values the UPDATE statements below
            ' write, which is how a record-specific text gets cleared.
            Dim strRTFText As String = String.Empty
            Dim strSuchbegriff As String = String.Empty
            Dim strPrjNr As String = String.Empty
            ' The WHERE clauses compare against the record number without its first character. For
            ' example, a PrjRepNr of "X1042" matches PrjNr, RepNr or BestellNr "1042". When
            ' PrjRepNr is empty, an empty number is compared.
            If Not String.IsNullOrEmpty(AppSettings.PrjRepNr) Then
                strPrjNr = AppSettings.PrjRepNr.Substring(1)
            End If
            Dim strColumn As String = String.Empty
            ' Maps text kind and document category to the record column that holds the
            ' record-specific text. SetDataAnschreibenSchlusstext uses the same mapping, so both
            ' must change together. Combinations not listed here leave strColumn empty.
            Select Case AppSettings.StartTyp
                Case "ANSCHREIBEN"
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            strColumn = "AnschreibenAngebot"
                        Case "AUFTRAGSBESTÄTIGUNG"
                            strColumn = "AnschreibenAuftragsbest"
                        Case "RECHNUNG"
                            strColumn = "AnschreibenRechnung"
                        Case "BESTELLUNG"
                            strColumn = "BestellungAnschreiben"
                        Case "ANFRAGE"
                            strColumn = "AnfrageAnschreiben"
                        Case "REPARATUR"
                            strColumn = "Anschreiben"
                    End Select

                Case "SCHLUSSTEXT"
                    ' Project records spell the closing-text columns with ß and supplement records
                    ' with ss, so Quelle chooses between the two names. Other sources get no
                    ' column in these three cases.
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextAngebot"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextAngebot"
                            End If
                        Case "AUFTRAGSBESTÄTIGUNG"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextAuftragsbest"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextAuftragsbest"
                            End If
                        Case "RECHNUNG"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextRechnung"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextRechnung"
                            End If
                        Case "BESTELLUNG"
                            strColumn = "BestellungSchlusstext"
                        Case "ANFRAGE"
                            strColumn = "AnfrageSchlusstext"
                        Case "REPARATUR"
                            strColumn = "Schlußtext"
                    End Select
                Case "DECKBLATT"
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            strColumn = "AnschreibenDeckblattAngebot"
                        Case "AUFTRAGSBESTÄTIGUNG"
                            strColumn = "AnschreibenDeckblattAuftragsbest"
                        Case "RECHNUNG"
                            strColumn = "AnschreibenDeckblattRechnung"
                    End Select
                Case "ANSCHREIBENSUB"
                    strColumn = "Anschreiben"
                Case "SCHLUSSTEXTSUB"
                    strColumn = "Schlusstext"
            End Select
            ' Under JET each source lives in its own database, so Quelle picks the key handed to
            ' DataAccess.GetDatabaseConnectionString. The SQL branch further down uses a single
            ' connection and tells sources apart by table prefix.
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                Dim OleDBCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                Dim strConnString As String = String.Empty
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strConnString = "CDPROJEK"
                    Case "REPARATUR"
                        strConnString = "CDREPARA"
                    Case "BESTELLUNG"
                        strConnString = "CDBESTELL"
                End Select
                Dim objconn As OleDb.OleDbConnection = New OleDb.OleDbConnection(DataAccess.GetDatabaseConnectionString(strConnString))

                objconn.Open()
                ' The flag carried by the text decides between blanking the record's column and
                ' deleting a standard row.
                If pDataRTFText.Projektspezifisch Then
                    Select Case AppSettings.Quelle
                        Case "PROJEKT"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBENSUB", "SCHLUSSTEXTSUB"
                                    ' SubunternehmerNr and NachtragNr are appended to the
                                    ' statement as text, so these UPDATE statements carry only two
                                    ' ? placeholders: text and record number.
                                    strSelect = "UPDATE Subunternehmer SET [" & strColumn & "] =  ? WHERE [PrjNr] = ? AND SubunternehmerNr =" & AppSettings.SubunternehmerNr
                                Case "ANSCHREIBEN", "SCHLUSSTEXT", "DECKBLATT"
                                    strSelect = "UPDATE Vormaske SET [" & strColumn & "] =  ? WHERE [PrjNr] = ?"
                            End Select
                        Case "PROJEKTNACHTRAG"
                            strSelect = "UPDATE Nachtrag SET [" & strColumn & "] =  ? WHERE [PrjNr] = ? AND NachtragNr =" & AppSettings.NachtragNr.ToString
                        Case "REPARATUR"
                            strSelect = "UPDATE Vormaske SET [" & strColumn & "] =  ? WHERE [RepNr] = ?"
                        Case "BESTELLUNG"
                            If AppSettings.Kategorie = "BESTELLUNG" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    ' Order and request records keep the search term in a column
                                    ' of its own, so both columns are cleared and the statement
                                    ' takes three placeholders.
                                    strSelect = "UPDATE Vormaske SET [BestellungAnschreibenSuchbegriff] = ?, [BestellungAnschreiben] = ? WHERE [BestellNr] = ?"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Vormaske SET [BestellungSchlusstextSuchbegriff] =  ?,  [BestellungSchlusstext] = ? WHERE BestellNr = ?"
                                End If
                            ElseIf AppSettings.Kategorie = "ANFRAGE" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSelect = "UPDATE Vormaske SET [AnfrageAnschreibenSuchbegriff] = ?,  AnfrageAnschreiben = ? WHERE BestellNr = ?"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Vormaske SET AnfrageSchlusstextSuchbegriff =  ?,  AnfrageSchlusstext = ? WHERE BestellNr = ?"
                                End If
                            End If
                    End Select

                    ' OleDb binds ? placeholders by position, not by name. The parameters are
                    ' therefore added in placeholder order: search term, text and number for
                    ' orders, and text and number for everything else.
                    OleDBCmd = New OleDb.OleDbCommand(strSelect, objconn)
                    With OleDBCmd
                        Select Case AppSettings.Quelle
                            Case "BESTELLUNG"
                                .Parameters.AddWithValue("?", strSuchbegriff)
                                .Parameters.AddWithValue("?", strRTFText)
                                .Parameters.AddWithValue("?", strPrjNr)

                            Case Else
                                .Parameters.AddWithValue("?", strRTFText)
                                .Parameters.AddWithValue("?", strPrjNr)
                        End Select

                    End With

                Else
                    ' Standard texts of orders and requests live in their own tables keyed by
                    ' AnBezeichnung or SBezeichnung. All other standard tables are keyed by
                    ' Suchbegriff, the default set here.
                    Dim strTable As String = String.Empty
                    Dim strSuchbegriffTitel As String = "Suchbegriff"

                    Select Case AppSettings.StartTyp
                        Case "ANSCHREIBEN", "DECKBLATT"
                            If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                                strTable = "AnschreibenTextStandard"
                                strSuchbegriffTitel = "AnBezeichnung"
                            Else
                                strTable = "Anschreiben"
                            End If
                        Case "SCHLUSSTEXT"
                            If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                                strTable = "SchlussTextStandard"
                                strSuchbegriffTitel = "SBezeichnung"
                            Else
                                strTable = "Schlußtext"
                            End If
                        Case "ANSCHREIBENSUB"
                            strTable = "AnschreibenSub"
                        Case "SCHLUSSTEXTSUB"
                            strTable = "SchlusstextSub"

                    End Select
                    strSelect = "DELETE FROM " & strTable & "  WHERE " & strSuchbegriffTitel & " = ?"
                    OleDBCmd = New OleDb.OleDbCommand(strSelect, objconn)
                    ' A Nothing search term is matched as an empty string, so only rows whose key
                    ' is exactly empty would be removed.
                    OleDBCmd.Parameters.AddWithValue("?", If(pDataRTFText.Suchbegriff, String.Empty))
                End If

                ' The connection is closed even when the statement fails. The exception then
                ' travels on to the outer handler and its message box.
                Try
                    OleDBCmd.ExecuteNonQuery()
                Finally
                    objconn.Close()
                End Try
                objconn = Nothing
            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                ' Under SQL Server one connection serves all sources. The prefix chosen next
                ' (Projek, Bestell or Repara) is put in front of every table name to select the
                ' source.
                Dim Sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(DataAccess.GetDatabaseConnectionString(Nothing))
                Sqlconn.Open()
                Dim strTable As String = String.Empty
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strTable = "Projek"
                    Case "BESTELLUNG"
                        strTable = "Bestell"
                    Case "REPARATUR"
                        strTable = "Repara"
                End Select
                Dim Sqlcmd As SqlClient.SqlCommand
                If pDataRTFText.Projektspezifisch Then

                    Select Case AppSettings.Quelle
                        Case "PROJEKT"
                            If AppSettings.StartTyp = "ANSCHREIBENSUB" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB" Then
                                ' The subcontractor number is appended as text, while text and
                                ' project number are bound as named parameters.
                                strSelect = "UPDATE " & strTable & "_Subunternehmer SET " & strColumn & " =  @strAnschreibenSchlusstextAngebot WHERE PrjNr = @strPrjNr AND SubunternehmerNr=" & AppSettings.SubunternehmerNr
                            Else
                                strSelect = "UPDATE " & strTable & "_Vormaske SET " & strColumn & " =  @strAnschreibenSchlusstextAngebot WHERE PrjNr = @strPrjNr"
                            End If
                        Case "BESTELLUNG"
                            ' For orders the search-term column name is the text column name plus
                            ' "Suchbegriff". For example, BestellungAnschreiben gives
                            ' BestellungAnschreibenSuchbegriff. Both columns receive the same
                            ' empty parameter value.
                            strSelect = "UPDATE " & strTable & "_Vormaske SET " & strColumn & "Suchbegriff = @strAnschreibenSchlusstextAngebot, " & strColumn & " =  @strAnschreibenSchlusstextAngebot WHERE BestellNr = @strPrjNr"
                        Case "PROJEKTNACHTRAG"
                            strSelect = "UPDATE " & strTable & "_Nachtrag SET " & strColumn & " =  @strAnschreibenSchlusstextAngebot WHERE PrjNr = @strPrjNr AND NachtragNr=" & AppSettings.NachtragNr.ToString
                        Case "REPARATUR"
                            strSelect = "UPDATE " & strTable & "_Vormaske SET " & strColumn & " =  @strAnschreibenSchlusstextAngebot WHERE RepNr = @strPrjNr"
                    End Select

                    Sqlcmd = New SqlClient.SqlCommand(strSelect, Sqlconn)
                    ' SqlClient binds by name, so the order of these two calls does not matter,
                    ' unlike the OleDb branch.
                    Sqlcmd.Parameters.AddWithValue("@strAnschreibenSchlusstextAngebot", strRTFText)
                    Sqlcmd.Parameters.AddWithValue("@strPrjNr", strPrjNr)
                Else
                    Dim strTableSuchbegriff As String = ""
                    Dim strSuchbegriffTitel As String = "Suchbegriff"
                    ' Uses the same table choice as the JET branch, with the source prefix and an
                    ' underscore in front. For example, Bestell with SCHLUSSTEXT for an order
                    ' gives Bestell_SchlusstextStandard, keyed by SBezeichnung.
                    Select Case AppSettings.StartTyp
                        Case "ANSCHREIBEN", "DECKBLATT"
                            If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                                strTableSuchbegriff = strTable & "_AnschreibentextStandard"
                                strSuchbegriffTitel = "AnBezeichnung"
                            Else
                                strTableSuchbegriff = strTable & "_Anschreiben"
                            End If
                        Case "ANSCHREIBENSUB"
                            strTableSuchbegriff = strTable & "_AnschreibenSub"
                        Case "SCHLUSSTEXT"
                            If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                                strTableSuchbegriff = strTable & "_SchlusstextStandard"
                                strSuchbegriffTitel = "SBezeichnung"
                            Else
                                strTableSuchbegriff = strTable & "_Schlußtext"
                            End If
                        Case "SCHLUSSTEXTSUB"
                            strTableSuchbegriff = strTable & "_SchlusstextSub"

                    End Select
                    strSelect = "DELETE FROM " & strTableSuchbegriff & "  WHERE " & strSuchbegriffTitel & " = @strSuchbegriff"
                    Sqlcmd = New SqlClient.SqlCommand(strSelect, Sqlconn)
                    Sqlcmd.Parameters.AddWithValue("@strSuchbegriff", If(pDataRTFText.Suchbegriff, String.Empty))
                End If

                Try
                    ' Executes, then closes the connection in Finally whether or not the statement
                    ' succeeded.
                    Sqlcmd.ExecuteNonQuery()
                Finally
                    Sqlconn.Close()
                End Try
                Sqlconn = Nothing
            End If
        Catch ex As Exception
            ' Any exception ends here: the user sees the message and the method returns normally,
            ' so the caller receives no signal that nothing was deleted.
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.DeleteDataAnschreibenSchlusstext", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Returns every text module whose Kategorie contains the letters AS anywhere, read from
    ''' Textbausteine under JET or Firmen_Textbausteine under SQL Server. Each row becomes a
    ''' Textbaustein whose Suchbegriff, Text and Kategorie are converted with ToString, so DBNull
    ''' becomes an empty string. An empty result gives an empty list, but any exception shows a
    ''' message and returns Nothing, so callers have to test for Nothing.
    ''' </summary>
    Public Shared Function GetDataSourceTextbausteine() As List(Of Textbaustein)
        Dim objTextbausteine As List(Of Textbaustein) = Nothing
        Dim aTextbausteine As New List(Of Textbaustein)
        Try
            Dim strSelect As String = String.Empty
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                ' The % on both sides matches AS at any position, so a Kategorie that merely
                ' contains these two letters is included as well.
                strSelect = "SELECT * FROM Textbausteine WHERE Kategorie  LIKE '%AS%'"

            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                strSelect = "SELECT * FROM Firmen_Textbausteine WHERE Kategorie LIKE '%AS%'"
            End If
            ' DataAccess.GetDataTextbausteine runs the query. Only the first table of the returned
            ' DataSet is read.
            Dim DS As DataSet = DataAccess.GetDataTextbausteine(strSelect)
            For Each row As DataRow In DS.Tables(0).Rows
                ' Extract the data from each DataRow where there is data.
                aTextbausteine.Add(New Textbaustein With {
                .Suchbegriff = row.Item("Suchbegriff").ToString,
                .Text = row.Item("Text").ToString,
                .Kategorie = row.Item("Kategorie").ToString
                })
            Next
            ' Assigned only after the loop completes, so a failure part-way through leaves the
            ' result as Nothing rather than a partial list.
            objTextbausteine = aTextbausteine
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.GetDataSourceTextbausteine", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return objTextbausteine
    End Function

    ''' <summary>
    ''' Builds the list of texts to choose from in two phases. First it loads every standard text
    ''' for the current source and text kind. Then, when a record is open (PrjRepNr set), it adds
    ''' the one text stored in that record. pstrTyp is only copied into each entry's Typ and
    ''' influences no query. On an exception the message is shown and an empty list is returned,
    ''' because objRTFTexte starts empty and is replaced only at the end.
    ''' </summary>
    Public Shared Function GetDataSourceTexte(ByVal pstrTyp As String) As List(Of RTFText)
        Dim objRTFTexte As New List(Of RTFText)
        Dim aTexte As New List(Of RTFText)
        Try
            Dim strSelect As String = String.Empty
            ' Chooses the standard-text table. SQL tables carry the source prefix, projects and
            ' supplements share one set of tables, and DECKBLATT reads the letter table. Any
            ' combination not listed leaves strSelect empty.
            Select Case AppSettings.Quelle
                Case "PROJEKT", "PROJEKTNACHTRAG"
                    Select Case AppSettings.StartTyp
                        Case "ANSCHREIBEN", "DECKBLATT"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM Anschreiben ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Projek_Anschreiben ORDER BY Suchbegriff"
                            End If
                        Case "SCHLUSSTEXT"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM Schlußtext ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Projek_Schlußtext ORDER BY Suchbegriff"
                            End If
                        Case "ANSCHREIBENSUB"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM AnschreibenSub ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Projek_AnschreibenSub ORDER BY Suchbegriff"
                            End If
                        Case "SCHLUSSTEXTSUB"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM SchlusstextSub ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Projek_SchlusstextSub ORDER BY Suchbegriff"
                            End If
                    End Select
                Case "REPARATUR"
                    Select Case AppSettings.StartTyp
                        Case "ANSCHREIBEN"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM Anschreiben ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Repara_Anschreiben ORDER BY Suchbegriff"
                            End If
                        Case "SCHLUSSTEXT"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM Schlußtext ORDER BY Suchbegriff"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Repara_Schlußtext ORDER BY Suchbegriff"
                            End If
                    End Select
                Case "BESTELLUNG"
                    Select Case AppSettings.StartTyp
                        Case "ANSCHREIBEN"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM AnschreibenTextStandard ORDER BY AnBezeichnung"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Bestell_AnschreibenTextStandard ORDER BY AnBezeichnung"
                            End If
                        Case "SCHLUSSTEXT"
                            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                                strSelect = "SELECT * FROM SchlusstextStandard ORDER BY SBezeichnung"
                            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                                strSelect = "SELECT * FROM Bestell_SchlusstextStandard ORDER BY SBezeichnung"
                            End If
                    End Select
            End Select

            ' Standard texts come from DataAccess.GetDataTextStamm and the record text below from
            ' GetDataTextProjekt. In both cases only Tables(0) is read.
            Dim DS As DataSet = DataAccess.GetDataTextStamm(strSelect)
            Dim intRowCount As Integer = DS.Tables(0).Rows.Count
            For Each row As DataRow In DS.Tables(0).Rows
                ' The field names depend on Kategorie, not Quelle. Order and request tables use
                ' AnBezeichnung/AnText or SBezeichnung/SchlussText, and all others use
                ' Suchbegriff/Text. For order or request with a StartTyp other than ANSCHREIBEN or
                ' SCHLUSSTEXT, the rows are skipped.
                Select Case AppSettings.Kategorie
                    Case "BESTELLUNG", "ANFRAGE"
                        If AppSettings.StartTyp = "ANSCHREIBEN" Then
                            ' Standard entries get Projektspezifisch False, which tells
                            ' DeleteDataAnschreibenSchlusstext to delete a lookup row by key.
                            aTexte.Add(New RTFText With {
                                   .Typ = pstrTyp,
                                   .Suchbegriff = row.Item("AnBezeichnung").ToString,
                                         .Status = "",
                                         .RTFText = row.Item("AnText").ToString,
                                         .Projektspezifisch = False
                         })
                        ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                            aTexte.Add(New RTFText With {
                                   .Typ = pstrTyp,
                                   .Suchbegriff = row.Item("SBezeichnung").ToString,
                                         .Status = "",
                                         .RTFText = row.Item("SchlussText").ToString,
                                         .Projektspezifisch = False
                         })
                        End If
                    Case Else
                        aTexte.Add(New RTFText With {
                                   .Typ = pstrTyp,
                                   .Suchbegriff = row.Item("Suchbegriff").ToString,
                                         .Status = "",
                                         .RTFText = row.Item("Text").ToString,
                                         .Projektspezifisch = False
                         })
                End Select

            Next

            ' The second phase runs only for an open record. The first character of PrjRepNr is
            ' dropped before comparing with the record number, and single quotes are doubled
            ' because the value is embedded as a literal.
            If Not String.IsNullOrEmpty(AppSettings.PrjRepNr) Then
                Select Case AppSettings.Quelle

                    Case "PROJEKT"
                        Dim strTable As String = ""
                        Dim strTableSub As String = ""
                        If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                            strTable = "Vormaske"
                            strTableSub = "Subunternehmer"
                        ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                            strTable = "Projek" & "_Vormaske"
                            strTableSub = "Projek" & "_Subunternehmer"
                        End If
                        Select Case AppSettings.Kategorie
                            Case "ANGEBOT"
                                ' Each category reads all three of its text columns plus HNr in
                                ' one row. Which column is used is decided further down by
                                ' StartTyp.
                                strSelect = "SELECT AnschreibenAngebot, SchlußtextAngebot, AnschreibenDeckblattAngebot, HNr FROM " & strTable & " WHERE PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"
                            Case "AUFTRAGSBESTÄTIGUNG"
                                strSelect = "SELECT AnschreibenAuftragsbest, SchlußtextAuftragsbest, AnschreibenDeckblattAuftragsbest, HNr FROM " & strTable & " WHERE PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"
                            Case "RECHNUNG"
                                strSelect = "SELECT AnschreibenRechnung, SchlußtextRechnung, AnschreibenDeckblattRechnung, HNr FROM " & strTable & " WHERE PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"
                            Case "SUBUNTERNEHMER"
                                ' Subcontractor rows are found by project number and
                                ' SubunternehmerNr, both as quoted literals. HNr is not selected
                                ' here, which is why the customer lookup below leaves out this
                                ' category.
                                strSelect = "SELECT Anschreiben, Schlusstext FROM " & strTableSub & " WHERE PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND SubunternehmerNr = '" & AppSettings.SubunternehmerNr & "'"
                        End Select
                    Case "PROJEKTNACHTRAG"
                        If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                            Select Case AppSettings.Kategorie
                                Case "ANGEBOT"
                                    ' The supplement is joined with the project record on PrjNr so
                                    ' that HNr comes from the project. The aliases are the column
                                    ' names the reading code below uses for supplements.
                                    strSelect = "SELECT Nachtrag.AnschreibenAngebot as AnschrAngebot, Nachtrag.SchlusstextAngebot as SchlussAngebot, Nachtrag.AnschreibenDeckblattAngebot as AnschrDeckblattAngebot, HNr FROM Nachtrag INNER JOIN Vormaske ON Nachtrag.PrjNr=Vormaske.PrjNr WHERE Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                                Case "AUFTRAGSBESTÄTIGUNG"
                                    strSelect = "SELECT Nachtrag.AnschreibenAuftragsbest as AnschrAuftragsbest, Nachtrag.SchlusstextAuftragsbest as SchlussAuftragsbest, Nachtrag.AnschreibenDeckblattAuftragsbest as AnschrDeckblattAuftragsbest, HNr FROM Nachtrag INNER JOIN Vormaske ON Nachtrag.PrjNr=Vormaske.PrjNr WHERE Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                                Case "RECHNUNG"
                                    strSelect = "SELECT Nachtrag.AnschreibenRechnung as AnschrRechnung, Nachtrag.SchlusstextRechnung as SchlussRechnung, Nachtrag.AnschreibenDeckblattRechnung as AnschrDeckblattRechnung, HNr FROM Nachtrag INNER JOIN Vormaske ON Nachtrag.PrjNr=Vormaske.PrjNr WHERE Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                            End Select
                        ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                            Select Case AppSettings.Kategorie
                                Case "ANGEBOT"
                                    strSelect = "SELECT Projek_Nachtrag.AnschreibenAngebot as AnschrAngebot, Projek_Nachtrag.SchlusstextAngebot as SchlussAngebot, Projek_Nachtrag.AnschreibenDeckblattAngebot as AnschrDeckblattAngebot, HNr FROM Projek_Nachtrag INNER JOIN Projek_Vormaske ON Projek_Nachtrag.PrjNr=Projek_Vormaske.PrjNr WHERE Projek_Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                                Case "AUFTRAGSBESTÄTIGUNG"
                                    strSelect = "SELECT Projek_Nachtrag.AnschreibenAuftragsbest as AnschrAuftragsbest, Projek_Nachtrag.SchlusstextAuftragsbest as SchlussAuftragsbest, Projek_Nachtrag.AnschreibenDeckblattAuftragsbest as AnschrDeckblattAuftragsbest, HNr FROM Projek_Nachtrag INNER JOIN Projek_Vormaske ON Projek_Nachtrag.PrjNr=Projek_Vormaske.PrjNr WHERE Projek_Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                                Case "RECHNUNG"
                                    strSelect = "SELECT Projek_Nachtrag.AnschreibenRechnung as AnschrRechnung, Projek_Nachtrag.SchlusstextRechnung as SchlussRechnung, Projek_Nachtrag.AnschreibenDeckblattRechnung as AnschrDeckblattRechnung, HNr FROM Projek_Nachtrag INNER JOIN Projek_Vormaske ON Projek_Nachtrag.PrjNr=Projek_Vormaske.PrjNr WHERE Projek_Nachtrag.PrjNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "' AND NachtragNr=" & AppSettings.NachtragNr.ToString
                            End Select
                        End If

                    Case "REPARATUR"
                        Dim strTable As String = ""
                        If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                            strTable = "Vormaske"
                        ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                            strTable = "Repara" & "_Vormaske"
                        End If

                        ' Repair records have one letter column and one closing-text column and no
                        ' per-category columns.
                        strSelect = "SELECT Anschreiben, Schlußtext, HNr FROM " & strTable & " WHERE RepNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"

                    Case "BESTELLUNG"
                        Dim strTable2 As String = ""
                        If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                            strTable2 = "Vormaske"
                        ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                            strTable2 = "Bestell" & "_Vormaske"
                        End If
                        Select Case AppSettings.Kategorie
                            Case "BESTELLUNG"
                                ' Order records keep text and search term in separate columns,
                                ' which are read together here. No HNr is selected, so orders are
                                ' excluded from the customer lookup.
                                strSelect = "SELECT BestellungAnschreiben,BestellungAnschreibenSuchbegriff, BestellungSchlusstext, BestellungSchlusstextSuchbegriff FROM " & strTable2 & " WHERE BestellNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"
                            Case "ANFRAGE"
                                strSelect = "SELECT AnfrageAnschreiben, AnfrageAnschreibenSuchbegriff, AnfrageSchlusstext, AnfrageSchlusstextSuchbegriff FROM " & strTable2 & " WHERE BestellNr = '" & AppSettings.PrjRepNr.Substring(1).Replace("'", "''") & "'"
                        End Select
                End Select

                'Daten-Dataset erzeugen
                Dim DS2 As DataSet = DataAccess.GetDataTextProjekt(strSelect)
                ' Only the first returned row is used. When no row matches, no record-specific
                ' entry is added.
                If DS2.Tables(0).Rows.Count > 0 Then
                    If AppSettings.Quelle = "REPARATUR" Or AppSettings.Quelle = "PROJEKT" Or AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                        ' Sets the customer from HNr only while KundeNr is still Nothing and HNr
                        ' is not DBNull, so an earlier value is kept. The first character becomes
                        ' KundenArt and the rest KundeNr. For example, HNr "K4711" gives KundenArt
                        ' "K" and KundeNr "4711". An empty HNr throws in Substring and ends in the
                        ' error handler.
                        If AppSettings.Kategorie <> "SUBUNTERNEHMER" Then
                            If IsNothing(AppSettings.KundeNr) Then
                                If Not IsDBNull(DS2.Tables(0).Rows(0).Item("HNr")) Then
                                    AppSettings.KundeNr = DS2.Tables(0).Rows(0).Item("HNr").ToString.Substring(1)
                                    AppSettings.KundenArt = DS2.Tables(0).Rows(0).Item("HNr").ToString.Substring(0, 1)
                                End If
                            End If
                        End If
                    End If
                    Dim strRTFText As String = ""
                    ' Reads the column that matches StartTyp and Kategorie, turning DBNull into an
                    ' empty string. Each case needs a column that the matching query above
                    ' selected. For example, ANSCHREIBENSUB and SCHLUSSTEXTSUB read columns that
                    ' only the SUBUNTERNEHMER query provides. If StartTyp and Kategorie do not
                    ' agree, Item throws and the error handler runs.
                    Select Case AppSettings.Quelle
                        Case "PROJEKT"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBEN"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenRechnung")).ToString
                                    End Select
                                Case "SCHLUSSTEXT"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlußtextAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("SchlußtextAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlußtextAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("SchlußtextAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlußtextRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("SchlußtextRechnung")).ToString
                                    End Select
                                Case "DECKBLATT"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("AnschreibenDeckblattRechnung")).ToString
                                    End Select
                                Case "ANSCHREIBENSUB"
                                    strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("Anschreiben")) = True, "", DS2.Tables(0).Rows(0).Item("Anschreiben")).ToString
                                Case "SCHLUSSTEXTSUB"
                                    strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("Schlusstext")) = True, "", DS2.Tables(0).Rows(0).Item("Schlusstext")).ToString
                            End Select
                        Case "PROJEKTNACHTRAG"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBEN"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrRechnung")).ToString
                                    End Select
                                Case "SCHLUSSTEXT"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlussAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("SchlussAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlussAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("SchlussAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("SchlussRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("SchlussRechnung")).ToString
                                    End Select
                                Case "DECKBLATT"
                                    Select Case AppSettings.Kategorie
                                        Case "ANGEBOT"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrDeckblattAngebot")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrDeckblattAngebot")).ToString
                                        Case "AUFTRAGSBESTÄTIGUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrDeckblattAuftragsbest")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrDeckblattAuftragsbest")).ToString
                                        Case "RECHNUNG"
                                            strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnschrDeckblattRechnung")) = True, "", DS2.Tables(0).Rows(0).Item("AnschrDeckblattRechnung")).ToString
                                    End Select
                            End Select
                        ' Repair texts are read straight from Anschreiben or Schlußtext, whatever
                        ' the category.
                        Case "REPARATUR"
                            If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("Anschreiben")) = True, "", DS2.Tables(0).Rows(0).Item("Anschreiben")).ToString
                            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("Schlußtext")) = True, "", DS2.Tables(0).Rows(0).Item("Schlußtext")).ToString
                            End If
                        ' Order and request texts are stored as raw RTF. Their search term is read
                        ' separately further down.
                        Case "BESTELLUNG"
                            Select Case AppSettings.Kategorie
                                Case "BESTELLUNG"
                                    If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                        strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("BestellungAnschreiben")) = True, "", DS2.Tables(0).Rows(0).Item("BestellungAnschreiben")).ToString

                                    ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                        strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("BestellungSchlusstext")) = True, "", DS2.Tables(0).Rows(0).Item("BestellungSchlusstext")).ToString
                                    End If
                                Case "ANFRAGE"
                                    If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                        strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnfrageAnschreiben")) = True, "", DS2.Tables(0).Rows(0).Item("AnfrageAnschreiben")).ToString
                                    ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                        strRTFText = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnfrageSchlusstext")) = True, "", DS2.Tables(0).Rows(0).Item("AnfrageSchlusstext")).ToString
                                    End If
                            End Select
                    End Select

                    ' Auslesen des Suchbegriffes für spez. Anschreiben/Schlusstext je nach Quelle und AppSettings.StartTyp
                    Dim strSuchbegriff As String = String.Empty
                    ' Receives the RTF without any key prefix. It stays empty when the stored
                    ' value has no bar and the category keeps no separate key column.
                    Dim strRTFText2 As String = String.Empty

                    ' Project-specific texts are stored as one string with the search term in
                    ' front, separated by "|". SetDataAnschreibenSchlusstext writes "1|key|rtf"
                    ' for project and supplement texts and "key|rtf" for repair and subcontractor
                    ' texts. With more than two parts the key is element 1 and everything after it
                    ' is joined back with "|", except for repair and subcontractor texts, whose key
                    ' is always element 0. With exactly two parts the key is element 0.
                    ' Example: "1|Standard|{\rtf1 ...}" gives the key "Standard" and the RTF after
                    ' the second bar.
                    If strRTFText.Contains("|") Then
                        'Suchbegriff aus Teilstring einlesen
                        Dim arrSplit() As String = strRTFText.Split("|"c)

                        If arrSplit.Length >= 2 Then
                            If arrSplit.Length > 2 AndAlso AppSettings.Quelle <> "REPARATUR" AndAlso AppSettings.Kategorie <> "SUBUNTERNEHMER" Then
                                strSuchbegriff = arrSplit(1)
                                ' Joining the remaining parts back together puts back any bars
                                ' that appear inside the RTF itself, so only the leading prefix is
                                ' removed.
                                strRTFText2 = String.Join("|", arrSplit.Skip(2))
                            Else
                                strSuchbegriff = arrSplit(0)
                                strRTFText2 = String.Join("|", arrSplit.Skip(1))
                            End If
                        End If
                    Else
                        ' Wenn RTF-Text keine "|" enthält, Suchbegriff aus Feld DB-Textspalten einlesen:
                        Select Case AppSettings.Kategorie
                            ' Order and request texts are saved without a prefix and keep their
                            ' key in a separate Suchbegriff column. For any other category, a
                            ' value without a bar leaves both key and text empty, so no entry is
                            ' added.
                            Case "ANFRAGE"
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSuchbegriff = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnfrageAnschreibenSuchbegriff")) = True, "", DS2.Tables(0).Rows(0).Item("AnfrageAnschreibenSuchbegriff")).ToString
                                    strRTFText2 = strRTFText
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSuchbegriff = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("AnfrageSchlusstextSuchbegriff")) = True, "", DS2.Tables(0).Rows(0).Item("AnfrageSchlusstextSuchbegriff")).ToString
                                    strRTFText2 = strRTFText
                                End If

                            Case "BESTELLUNG"
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSuchbegriff = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("BestellungAnschreibenSuchbegriff")) = True, "", DS2.Tables(0).Rows(0).Item("BestellungAnschreibenSuchbegriff")).ToString
                                    strRTFText2 = strRTFText
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSuchbegriff = IIf(IsDBNull(DS2.Tables(0).Rows(0).Item("BestellungSchlusstextSuchbegriff")) = True, "", DS2.Tables(0).Rows(0).Item("BestellungSchlusstextSuchbegriff")).ToString
                                    strRTFText2 = strRTFText
                                End If

                        End Select
                    End If

                    ' An entry is added when either a key or a text was found. A key with no text
                    ' receives a fixed minimal RTF document with one empty Arial paragraph, so the
                    ' entry never carries an empty RTFText.
                    If Not String.IsNullOrEmpty(strRTFText2) Or Not String.IsNullOrEmpty(strSuchbegriff) Then
                        ' Wenn kein Anschreiben vorhanden, Dummytext erzeugen
                        If String.IsNullOrEmpty(strRTFText2) Then
                            strRTFText2 = "{\rtf1\ansi\ansicpg1252\uc1\deff0{\fonttbl{\f0\fnil\fcharset0\fprq2 Arial;}{\f1\fswiss\fcharset0\fprq2 Arial;}{\f2\froman\fcharset2\fprq2 Symbol;}}{\colortbl;}{\stylesheet{\s0\itap0\nowidctlpar\f0\fs24 [Normal];}{\*\cs10\additive Default Paragraph Font;}}{\*\generator TX_RTF32 18.0.541.501;}\paperw10206\paperh15840\margl283\margt1440\margr283\margb1440\deftab1134\widowctrl\lytexcttp\formshade\sectd\headery720\footery720\pgwsxn12240\pghsxn15840\marglsxn150\margtsxn1440\margrsxn2700\margbsxn1440\pgbrdropt32\pard\itap0\nowidctlpar\plain\f1\fs20\par }"
                        End If
                        ' Projektspezifisch True marks this entry as the record's own copy.
                        ' DeleteDataAnschreibenSchlusstext checks this flag to blank the record
                        ' column instead of deleting a lookup row.
                        aTexte.Add(New RTFText With {
                                  .Typ = pstrTyp,
                                  .Suchbegriff = strSuchbegriff,
                                          .Status = "",
                                          .RTFText = strRTFText2,
                                          .Projektspezifisch = True
                        })
                    End If
                End If
            End If

            ' False sorts before True, so for a shared search term the standard text comes first
            ' and the record's copy directly after it. For example, "Standard" (standard),
            ' "Standard" (record), "Zahlung". Entries with an empty key sort to the top.
            aTexte = aTexte.OrderBy(Function(t) t.Suchbegriff).ThenBy(Function(t) t.Projektspezifisch).ToList()
            objRTFTexte = aTexte
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.GetDataSourceTexte", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return objRTFTexte
    End Function


    ''' <summary>
    ''' Under SQL Server, writes a standard letter text to Projek_Anschreiben by search term.
    ''' pstrStatus "INSERT" adds a new row. "UPDATE" replaces the Text of every row whose
    ''' Suchbegriff equals pstrSuchbegriff exactly and case-sensitively, and changes nothing when no
    ''' row matches. Any other status does nothing.
    ''' </summary>
    Public Shared Sub SetDataAnschreiben(ByVal pstrStatus As String, ByVal pstrSuchbegriff As String, ByVal pstrRTFText As String)
        ' Diese Methode schreibt die Daten in die Datenquelle
        Try
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                Select Case pstrStatus
                    Case "INSERT"
                        ' Values are embedded as literals with single quotes doubled. A Nothing
                        ' argument throws on Replace and ends in the error message.
                        DataAccess.DBInsert("INSERT INTO Projek_Anschreiben (Suchbegriff, Text) VALUES ('" & pstrSuchbegriff.Replace("'", "''") & "', '" & pstrRTFText.Replace("'", "''") & "')")
                    Case "UPDATE"
                        ' The whole table is loaded and edited in memory, then handed together
                        ' with a SELECT on the same table to DataAccess.DBUpdate.
                        Dim DS As DataSet = DataAccess.GetDataTextStamm("SELECT * FROM Projek_Anschreiben ORDER BY Suchbegriff")
                        For Each DR As DataRow In DS.Tables(0).Rows
                            ' String.Equals compares ordinally, so "zahlung" does not match a row
                            ' keyed "Zahlung", and a Nothing argument matches no row.
                            If String.Equals(pstrSuchbegriff, DR.Item("Suchbegriff").ToString) Then
                                DR.Item("Text") = pstrRTFText
                            End If
                        Next
                        DataAccess.DBUpdate(DS, "SELECT * FROM Projek_Anschreiben")
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.SetDataAnschreiben", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Saves one text. With pbolPrjSpez set, it stores the text in the current record's column,
    ''' using the same column mapping as DeleteDataAnschreibenSchlusstext and the prefixed layout
    ''' that GetDataSourceTexte splits apart. Otherwise it replaces the standard entry with that key
    ''' by a DELETE followed by an INSERT. The mode comes from the argument, not from
    ''' pDataRTFText.Projektspezifisch.
    ''' </summary>
    Public Shared Sub SetDataAnschreibenSchlusstext(ByVal pDataRTFText As RTFText, pbolPrjSpez As Boolean)
        ' schreibt die Daten zurück
        Try
            ' A Nothing argument returns at once, writing nothing and showing no message.
            If IsNothing(pDataRTFText) Then Exit Sub
            Dim strSuchbegriff As String = pDataRTFText.Suchbegriff
            ' An empty or Nothing key is replaced so the stored value always carries a non-empty
            ' key. For example, "" is saved as "[Leerer Suchbegr.]". The DELETE for standard texts
            ' still matches the original key.
            If String.IsNullOrEmpty(strSuchbegriff) Then
                strSuchbegriff = "[Leerer Suchbegr.]"
            End If
            ' The raw RTF without a prefix. It goes directly into standard tables and into order
            ' columns, while other record columns receive strTextFeld.
            Dim strRTFText As String = pDataRTFText.RTFText
            Dim strColumn As String = String.Empty
            Select Case AppSettings.StartTyp
                Case "ANSCHREIBEN"
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            strColumn = "AnschreibenAngebot"
                        Case "AUFTRAGSBESTÄTIGUNG"
                            strColumn = "AnschreibenAuftragsbest"
                        Case "RECHNUNG"
                            strColumn = "AnschreibenRechnung"
                        Case "BESTELLUNG"
                            strColumn = "BestellungAnschreiben"
                        Case "ANFRAGE"
                            strColumn = "AnfrageAnschreiben"
                        Case "REPARATUR"
                            strColumn = "Anschreiben"
                    End Select

                Case "SCHLUSSTEXT"
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextAngebot"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextAngebot"
                            End If
                        Case "AUFTRAGSBESTÄTIGUNG"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextAuftragsbest"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextAuftragsbest"
                            End If

                        Case "RECHNUNG"
                            If AppSettings.Quelle = "PROJEKT" Then
                                strColumn = "SchlußtextRechnung"
                            ElseIf AppSettings.Quelle = "PROJEKTNACHTRAG" Then
                                strColumn = "SchlusstextRechnung"
                            End If

                        Case "BESTELLUNG"
                            strColumn = "BestellungSchlusstext"
                        Case "ANFRAGE"
                            strColumn = "AnfrageSchlusstext"
                        Case "REPARATUR"
                            strColumn = "Schlußtext"
                    End Select

                Case "DECKBLATT"
                    Select Case AppSettings.Kategorie
                        Case "ANGEBOT"
                            strColumn = "AnschreibenDeckblattAngebot"
                        Case "AUFTRAGSBESTÄTIGUNG"
                            strColumn = "AnschreibenDeckblattAuftragsbest"
                        Case "RECHNUNG"
                            strColumn = "AnschreibenDeckblattRechnung"
                    End Select
                Case "ANSCHREIBENSUB"
                    strColumn = "Anschreiben"
                Case "SCHLUSSTEXTSUB"
                    strColumn = "Schlusstext"

            End Select
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                Dim OleDBCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
                Dim strConnString As String = String.Empty
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strConnString = "CDPROJEK"
                    Case "REPARATUR"
                        strConnString = "CDREPARA"
                    Case "BESTELLUNG"
                        strConnString = "CDBESTELL"
                End Select
                ' The connection is only created here. It is opened right before the command runs
                ' in each branch.
                Dim objconn As OleDb.OleDbConnection = New OleDb.OleDbConnection(DataAccess.GetDatabaseConnectionString(strConnString))

                If pbolPrjSpez Then
                    ' Requires PrjRepNr to hold at least one character, otherwise Substring throws
                    ' and the error handler reports it. As in the other methods, the first
                    ' character is dropped.
                    Dim strPrjNr As String = AppSettings.PrjRepNr.Substring(1)
                    Dim strTextFeld As String = String.Empty
                    ' Builds the stored value. Repair and subcontractor texts get "key|rtf",
                    ' project and supplement texts get "1|key|rtf", and orders get raw RTF,
                    ' because their key goes to its own column. For example, key "Zahlung" on a
                    ' repair is stored as "Zahlung|{\rtf1...}". GetDataSourceTexte relies on
                    ' exactly these layouts.
                    Select Case AppSettings.Quelle
                        Case "REPARATUR"
                            strTextFeld = strSuchbegriff & "|" & pDataRTFText.RTFText
                        Case "PROJEKT", "PROJEKTNACHTRAG"
                            If AppSettings.Kategorie = "SUBUNTERNEHMER" Then
                                strTextFeld = strSuchbegriff & "|" & pDataRTFText.RTFText
                            Else
                                strTextFeld = "1|" & strSuchbegriff & "|" & pDataRTFText.RTFText
                            End If
                        Case "BESTELLUNG"
                            strTextFeld = pDataRTFText.RTFText
                    End Select
                    Dim strSelect As String = String.Empty
                    ' Copy of the key, which may be the placeholder, written into the order
                    ' search-term column.
                    Dim strSuchbegriffUmwandeln As String = strSuchbegriff
                    Select Case AppSettings.Quelle

                        Case "PROJEKT"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBENSUB", "SCHLUSSTEXTSUB"
                                    ' Unlike in the delete path, SubunternehmerNr and NachtragNr
                                    ' are bound as parameters here, giving three placeholders.
                                    strSelect = "UPDATE Subunternehmer SET [" & strColumn & "] =  ? WHERE [PrjNr] = ? AND [SubunternehmerNr] = ?"
                                Case "ANSCHREIBEN", "SCHLUSSTEXT", "DECKBLATT"
                                    strSelect = "UPDATE Vormaske SET [" & strColumn & "] =  ? WHERE [PrjNr] = ?"
                            End Select
                        Case "PROJEKTNACHTRAG"
                            strSelect = "UPDATE Nachtrag SET [" & strColumn & "] =  ? WHERE [PrjNr] = ? AND [NachtragNr] = ?"
                        Case "REPARATUR"
                            strSelect = "UPDATE Vormaske SET [" & strColumn & "] =  ? WHERE [RepNr] = ?"
                        Case "BESTELLUNG"
                            If AppSettings.Kategorie = "BESTELLUNG" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSelect = "UPDATE Vormaske SET [BestellungAnschreibenSuchbegriff] = ?, [BestellungAnschreiben] = ? WHERE [BestellNr] = ?"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Vormaske SET [BestellungSchlusstextSuchbegriff] =  ?,  [BestellungSchlusstext] = ? WHERE BestellNr = ?"
                                End If
                            ElseIf AppSettings.Kategorie = "ANFRAGE" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSelect = "UPDATE Vormaske SET [AnfrageAnschreibenSuchbegriff] = ?,  AnfrageAnschreiben = ? WHERE BestellNr = ?"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Vormaske SET AnfrageSchlusstextSuchbegriff =  ?,  AnfrageSchlusstext = ? WHERE BestellNr = ?"
                                End If
                            End If
                    End Select
                    objconn.Open()
                    OleDBCmd = New OleDb.OleDbCommand(strSelect, objconn)
                    ' The parameters must follow placeholder order. Orders bind key, raw RTF and
                    ' number. Projects and repairs bind the stored value and number, plus
                    ' SubunternehmerNr for subcontractor text kinds. Supplements bind the stored
                    ' value, number and NachtragNr.
                    Select Case AppSettings.Quelle
                        Case "BESTELLUNG"
                            OleDBCmd.Parameters.AddWithValue("?", strSuchbegriffUmwandeln)
                            OleDBCmd.Parameters.AddWithValue("?", strRTFText)
                            OleDBCmd.Parameters.AddWithValue("?", strPrjNr)
                        Case "PROJEKT", "REPARATUR"
                            OleDBCmd.Parameters.AddWithValue("?", strTextFeld)
                            OleDBCmd.Parameters.AddWithValue("?", strPrjNr)
                            If AppSettings.StartTyp = "ANSCHREIBENSUB" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB" Then
                                OleDBCmd.Parameters.AddWithValue("?", AppSettings.SubunternehmerNr)
                            End If
                        Case "PROJEKTNACHTRAG"
                            OleDBCmd.Parameters.AddWithValue("?", strTextFeld)
                            OleDBCmd.Parameters.AddWithValue("?", strPrjNr)
                            OleDBCmd.Parameters.AddWithValue("?", AppSettings.NachtragNr)
                    End Select

                    Try
                        OleDBCmd.ExecuteNonQuery()
                    Finally
                        objconn.Close()
                    End Try
                    objconn = Nothing
                Else
                    ' For standard texts, JET projects, supplements and repairs share the table
                    ' names Anschreiben, Schlußtext, AnschreibenSub and SchlusstextSub, while
                    ' orders use the ...Standard tables.
                    Dim strTable As String = String.Empty
                    ' Löschabfrage ausführen
                    Select Case AppSettings.Quelle
                        Case "PROJEKT", "REPARATUR", "PROJEKTNACHTRAG"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBEN", "DECKBLATT"
                                    strTable = "Anschreiben"
                                Case "SCHLUSSTEXT"
                                    strTable = "Schlußtext"
                                Case "ANSCHREIBENSUB"
                                    strTable = "AnschreibenSub"
                                Case "SCHLUSSTEXTSUB"
                                    strTable = "SchlusstextSub"
                            End Select
                        Case "BESTELLUNG"
                            If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                strTable = "AnschreibenTextStandard"
                            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                strTable = "SchlussTextStandard"
                            End If

                    End Select
                    Dim strSelect As String = String.Empty
                    Dim strTextNeu As String = String.Empty
                    ' Key and text column names follow Kategorie: AnBezeichnung/AnText or
                    ' SBezeichnung/SchlussText for orders and requests, and Suchbegriff/Text
                    ' otherwise.
                    If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                        If AppSettings.StartTyp = "ANSCHREIBEN" Then
                            strSelect = "DELETE FROM " & strTable & " WHERE AnBezeichnung = ?"
                            ' Although written with @ names, OleDb binds the values by position,
                            ' so the key has to be added before the text.
                            strTextNeu = "INSERT INTO " & strTable & " ([AnBezeichnung], [AnText]) VALUES (@strSuchbegriff, @strRTFText)"
                        ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                            strSelect = "DELETE FROM " & strTable & " WHERE SBezeichnung = ?"
                            strTextNeu = "INSERT INTO " & strTable & " ([SBezeichnung], [SchlussText]) VALUES (@strSuchbegriff, @strRTFText)"
                        End If
                    Else
                        strSelect = "DELETE FROM " & strTable & " WHERE Suchbegriff = ?"
                        strTextNeu = "INSERT INTO " & strTable & " ([Suchbegriff], [Text]) VALUES (@strSuchbegriff, @strRTFText)"
                    End If

                    objconn.Open()
                    ' DELETE and INSERT run on one connection without a transaction, so a failing
                    ' INSERT leaves the old entry deleted. Deleting the key first makes saving an
                    ' existing key replace it rather than duplicate it. For example, saving
                    ' "Zahlung" twice leaves one row.
                    Try
                        OleDBCmd = New OleDb.OleDbCommand(strSelect, objconn)
                        ' Uses the key as passed, with Nothing treated as empty. The INSERT below
                        ' uses strSuchbegriff, which may hold the placeholder.
                        OleDBCmd.Parameters.AddWithValue("?", If(pDataRTFText.Suchbegriff, String.Empty))
                        OleDBCmd.ExecuteNonQuery()

                        OleDBCmd = New OleDb.OleDbCommand(strTextNeu, objconn)

                        OleDBCmd.Parameters.AddWithValue("?", strSuchbegriff)
                        OleDBCmd.Parameters.AddWithValue("?", strRTFText)

                        OleDBCmd.ExecuteNonQuery()
                    Finally
                        objconn.Close()
                    End Try
                    objconn = Nothing
                End If


            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                Dim SqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
                ' Under SQL Server the connection key is Nothing, and the source is picked by
                ' table prefix instead.
                Dim Sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(DataAccess.GetDatabaseConnectionString(Nothing))
                If pbolPrjSpez Then
                    ' Same precondition as in the JET branch: PrjRepNr needs at least one
                    ' character.
                    Dim strPrjNr As String = AppSettings.PrjRepNr.Substring(1)
                    Dim strTextFeld As String = String.Empty
                    Select Case AppSettings.Quelle
                        Case "REPARATUR"
                            strTextFeld = strSuchbegriff & "|" & pDataRTFText.RTFText
                        Case "PROJEKT", "PROJEKTNACHTRAG"
                            If AppSettings.Kategorie = "SUBUNTERNEHMER" Then
                                strTextFeld = strSuchbegriff & "|" & pDataRTFText.RTFText
                            Else
                                strTextFeld = "1|" & strSuchbegriff & "|" & pDataRTFText.RTFText
                            End If
                        Case "BESTELLUNG"
                            strTextFeld = pDataRTFText.RTFText
                    End Select
                    Dim strSelect As String = String.Empty
                    Dim strSuchbegriffNeu As String = strSuchbegriff
                    Select Case AppSettings.Quelle
                        Case "PROJEKT"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBENSUB", "SCHLUSSTEXTSUB"
                                    ' For SQL Server the table names are written out with their
                                    ' prefix. SubunternehmerNr is bound by name.
                                    strSelect = "UPDATE Projek_Subunternehmer SET " & strColumn & " =  @strRTFTextNeu WHERE PrjNr = @strPrjNr AND SubunternehmerNr = @strSubunternehmerNr"
                                Case "ANSCHREIBEN", "SCHLUSSTEXT", "DECKBLATT"
                                    strSelect = "UPDATE Projek_Vormaske SET " & strColumn & " =  @strRTFTextNeu WHERE PrjNr = @strPrjNr"
                            End Select
                        Case "REPARATUR"
                            strSelect = "UPDATE Repara_Vormaske SET " & strColumn & " =  @strRTFTextNeu WHERE RepNr = @strPrjNr"
                        Case "BESTELLUNG"
                            If AppSettings.Kategorie = "ANFRAGE" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSelect = "UPDATE Bestell_Vormaske SET AnfrageAnschreibenSuchbegriff =  @strBestellungSuchbegriff,  AnfrageAnschreiben = @strRTFTextNeu WHERE BestellNr = @strPrjNr"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Bestell_Vormaske SET AnfrageSchlusstextSuchbegriff =  @strBestellungSuchbegriff,  AnfrageSchlusstext = @strRTFTextNeu WHERE BestellNr = @strPrjNr"
                                End If
                            ElseIf AppSettings.Kategorie = "BESTELLUNG" Then
                                If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                    strSelect = "UPDATE Bestell_Vormaske SET BestellungAnschreibenSuchbegriff =  @strBestellungSuchbegriff,  BestellungAnschreiben = @strRTFTextNeu WHERE BestellNr = @strPrjNr"
                                ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                    strSelect = "UPDATE Bestell_Vormaske SET BestellungSchlusstextSuchbegriff =  @strBestellungSuchbegriff,  BestellungSchlusstext = @strRTFTextNeu WHERE BestellNr = @strPrjNr"
                                End If
                            End If
                        Case "PROJEKTNACHTRAG"
                            ' NachtragNr is appended as text here, while PrjNr is bound as a
                            ' parameter.
                            strSelect = "UPDATE Projek_Nachtrag SET " & strColumn & " =  @strRTFTextNeu WHERE PrjNr = @strPrjNr AND NachtragNr =" & AppSettings.NachtragNr.ToString
                    End Select
                    Sqlconn.Open()
                    SqlCmd = New SqlClient.SqlCommand(strSelect, Sqlconn)
                    ' @strBestellungSuchbegriff is added only for the order and request
                    ' categories, whose statements name it. The subcontractor number is added only
                    ' for the SUB text kinds.
                    If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                        SqlCmd.Parameters.AddWithValue("@strBestellungSuchbegriff", strSuchbegriffNeu)
                    End If
                    SqlCmd.Parameters.AddWithValue("@strRTFTextNeu", strTextFeld)
                    SqlCmd.Parameters.AddWithValue("@strPrjNr", strPrjNr)
                    If AppSettings.StartTyp = "ANSCHREIBENSUB" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB" Then
                        SqlCmd.Parameters.AddWithValue("@strSubunternehmerNr", AppSettings.SubunternehmerNr)
                    End If
                    Try
                        SqlCmd.ExecuteNonQuery()
                    Finally
                        Sqlconn.Close()
                    End Try
                    Sqlconn = Nothing
                Else
                    Dim strTable As String = String.Empty
                    ' Löschabfrage ausführen
                    Select Case AppSettings.Quelle
                        ' Follows the JET table layout with source prefixes. Repairs and orders
                        ' are mapped only for ANSCHREIBEN and SCHLUSSTEXT.
                        Case "PROJEKT", "PROJEKTNACHTRAG"
                            Select Case AppSettings.StartTyp
                                Case "ANSCHREIBEN", "DECKBLATT"
                                    strTable = "Projek_Anschreiben"
                                Case "SCHLUSSTEXT"
                                    strTable = "Projek_Schlußtext"
                                Case "ANSCHREIBENSUB"
                                    strTable = "Projek_AnschreibenSub"
                                Case "SCHLUSSTEXTSUB"
                                    strTable = "Projek_SchlusstextSub"
                            End Select
                        Case "REPARATUR"
                            If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                strTable = "Repara_Anschreiben"
                            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                strTable = "Repara_Schlußtext"
                            End If
                        Case "BESTELLUNG"
                            If AppSettings.StartTyp = "ANSCHREIBEN" Then
                                strTable = "Bestell_AnschreibenTextStandard"
                            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                                strTable = "Bestell_SchlussTextStandard"
                            End If
                    End Select
                    Dim strSelect As String = String.Empty
                    Dim strTextNeu As String = String.Empty
                    If AppSettings.Kategorie = "BESTELLUNG" Or AppSettings.Kategorie = "ANFRAGE" Then
                        If AppSettings.StartTyp = "ANSCHREIBEN" Then
                            strSelect = "DELETE FROM " & strTable & " WHERE AnBezeichnung = @strSuchbegriffAlt"
                            strTextNeu = "INSERT INTO " & strTable & " (AnBezeichnung, AnText) VALUES (@strSuchbegriff, @strRTFText)"
                        ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                            strSelect = "DELETE FROM " & strTable & " WHERE SBezeichnung = @strSuchbegriffAlt"
                            strTextNeu = "INSERT INTO " & strTable & " (SBezeichnung, SchlussText) VALUES (@strSuchbegriff, @strRTFText)"
                        End If
                    Else
                        strSelect = "DELETE FROM " & strTable & " WHERE Suchbegriff = @strSuchbegriffAlt"
                        strTextNeu = "INSERT INTO " & strTable & " (Suchbegriff, Text) VALUES (@strSuchbegriff, @strRTFText)"
                    End If

                    Sqlconn.Open()

                    Try
                        SqlCmd = New SqlClient.SqlCommand(strSelect, Sqlconn)
                        ' @strSuchbegriffAlt holds the key as passed, with Nothing treated as
                        ' empty, and @strSuchbegriff holds the substituted one. They differ only
                        ' when the key was empty.
                        SqlCmd.Parameters.AddWithValue("@strSuchbegriffAlt", If(pDataRTFText.Suchbegriff, String.Empty))
                        SqlCmd.ExecuteNonQuery()

                        SqlCmd = New SqlClient.SqlCommand(strTextNeu, Sqlconn)
                        SqlCmd.Parameters.AddWithValue("@strSuchbegriff", strSuchbegriff)
                        SqlCmd.Parameters.AddWithValue("@strRTFText", strRTFText)

                        ' As in the JET branch, there is no transaction: if this INSERT fails, the
                        ' DELETE above stays in effect.
                        SqlCmd.ExecuteNonQuery()
                    Finally
                        Sqlconn.Close()
                    End Try
                    Sqlconn = Nothing

                End If

            End If

        Catch ex As Exception
            ' Any exception, including a database error or an absent record number, is shown here
            ' and not passed on to the caller.
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.SetDataAnschreibenSchlusstext", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of SetDataAnschreiben for Projek_Schlußtext, with the same INSERT and UPDATE
    ''' rules and the same exact, case-sensitive key match.
    ''' </summary>
    Public Shared Sub SetDataSchlusstext(ByVal pstrStatus As String, ByVal pstrSuchbegriff As String, ByVal pstrRTFText As String)
        ' Diese Methode schreibt die Daten in die Datenquelle

        Try
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                Select Case pstrStatus
                    Case "INSERT"
                        ' Values are embedded as literals with single quotes doubled. A Nothing
                        ' argument throws on Replace and ends in the error message.
                        DataAccess.DBInsert("INSERT INTO Projek_Schlußtext (Suchbegriff, Text) VALUES ('" & pstrSuchbegriff.Replace("'", "''") & "', '" & pstrRTFText.Replace("'", "''") & "')")
                    Case "UPDATE"
                        ' Loads all closing texts so the matching rows can be changed in memory
                        ' before DataAccess.DBUpdate receives them.
                        Dim DS As DataSet = DataAccess.GetDataTextStamm("SELECT * FROM Projek_Schlußtext ORDER BY Suchbegriff")
                        For Each DR As DataRow In DS.Tables(0).Rows
                            If String.Equals(pstrSuchbegriff, DR.Item("Suchbegriff").ToString) Then
                                DR.Item("Text") = pstrRTFText
                            End If
                        Next
                        ' The changed DataSet is passed with a SELECT on the same table. When no
                        ' key matched, no row in it was changed.
                        DataAccess.DBUpdate(DS, "SELECT * FROM Projek_Schlußtext")
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in DataSource.SetDataSchlusstext", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


End Class
