' Maps rows of an activity table and of two picture tables to objects, reading and writing them
' through the shared DataAccess helper with parameterized SQL. Tat_Taetigkeiten holds one activity
' record. Clear sets its defaults, both ReadFromDB overloads select a row and hand it to
' InitByDataRow, InsertToDB writes a new row and then reloads it, and UpdateInDB writes it back by
' RecordNr. VormaskeBild lists picture entries from either a repair or a project database, and one
' Boolean picks both the database and the number column. The database methods report failure
' through a False or empty result plus an error message passed by reference, and exceptions are
' caught rather than rethrown.
Imports Common.VB.Classes

Namespace Classes.DataClasses
    ''' <summary>
    ''' One activity row; the property names match the column names used in every SQL string and
    ''' DataRow lookup below, so renaming a column means changing the select list, insert, update
    ''' and InitByDataRow together.
    ''' </summary>
    Public Class Tat_Taetigkeiten

        ''' <summary>
        ''' Logical database key passed to DataAccess both for resolving the physical table name and
        ''' for choosing where each statement runs.
        ''' </summary>
        Public Const DBNAME As String = "Tat"
        Public Const TABLENAME As String = "Tätigkeiten"

        Public Property RecordNr As Integer
        Public Property KundenNr As String
        Public Property KundenArt As String
        Public Property KundenAdr As String
        Public Property Datum As Date
        Public Property Uhrzeit As Date
        Public Property Titel As String
        Public Property Tätigkeit As String
        Public Property ReparaturNr As String
        Public Property ReparaturSuchwort As String
        Public Property ProjektNr As String
        Public Property ProjektSuchwort As String
        Public Property Mitarbeiter As String

        ''' <summary>
        ''' Starting from Clear means a fresh object already has the same defaults that a failed
        ''' read leaves behind.
        ''' </summary>
        Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            RecordNr = 0
            KundenNr = ""
            KundenArt = ""
            KundenAdr = ""
            ' 1/1/1900 stands in for "no date" in both Datum and Uhrzeit; InitByDataRow falls back
            ' to the same value when the column is empty.
            Datum = #1/1/1900#
            Uhrzeit = #1/1/1900#
            Titel = ""
            Tätigkeit = ""
            ReparaturNr = ""
            ReparaturSuchwort = ""
            ProjektNr = ""
            ProjektSuchwort = ""
            Mitarbeiter = ""
        End Sub

        ''' <summary>
        ''' Overwrites every property, including RecordNr, from pSource; passing Nothing raises a
        ''' NullReferenceException because nothing here is guarded.
        ''' </summary>
        Public Sub Copy(ByVal pSource As Tat_Taetigkeiten)
            RecordNr = pSource.RecordNr
            KundenNr = pSource.KundenNr
            KundenArt = pSource.KundenArt
            KundenAdr = pSource.KundenAdr
            Datum = pSource.Datum
            Uhrzeit = pSource.Uhrzeit
            Titel = pSource.Titel
            Tätigkeit = pSource.Tätigkeit
            ReparaturNr = pSource.ReparaturNr
            ReparaturSuchwort = pSource.ReparaturSuchwort
            ProjektNr = pSource.ProjektNr
            ProjektSuchwort = pSource.ProjektSuchwort
            Mitarbeiter = pSource.Mitarbeiter
        End Sub

        ''' <summary>
        ''' Shared column list used by both ReadFromDB overloads, which append their own WHERE
        ''' clause; it must keep naming every column InitByDataRow reads, or the row lookup throws
        ''' and the read fails.
        ''' </summary>
        Private Shared Function GetSQLReadString(pDA As DataAccess) As String
            Return "SELECT RecordNr, KundenNr, KundenArt, KundenAdr, Datum, Uhrzeit, Titel, Tätigkeit, ReparaturNr, " & _
                "ReparaturSuchwort, ProjektNr, ProjektSuchwort, Mitarbeiter" & _
                " FROM " & pDA.GetTableName(Tat_Taetigkeiten.DBNAME, Tat_Taetigkeiten.TABLENAME)
        End Function

        ''' <summary>
        ''' Fills the properties from one DataRow; any missing column or failed conversion is
        ''' caught, returns False and puts the exception text in prefstrErrMsg, leaving the object
        ''' partly filled for the caller to clear.
        ''' </summary>
        Private Function InitByDataRow(ByVal pRow As DataRow, ByRef prefstrErrMsg As String) As Boolean
            InitByDataRow = False
            prefstrErrMsg = ""

            Try
                RecordNr = DataAccess.CInt(pRow("RecordNr"))
                KundenNr = DataAccess.CStr(pRow("KundenNr"))
                KundenArt = DataAccess.CStr(pRow("KundenArt"))
                KundenAdr = DataAccess.CStr(pRow("KundenAdr"))
                ' The two-argument If returns the converted date unless it is Nothing, so a
                ' database null becomes the 1/1/1900 default.
                Datum = If(DataAccess.CDate(pRow("Datum")), #1/1/1900#)
                Uhrzeit = If(DataAccess.CDate(pRow("Uhrzeit")), #1/1/1900#)
                Titel = DataAccess.CStr(pRow("Titel"))
                Tätigkeit = DataAccess.CStr(pRow("Tätigkeit"))
                ReparaturNr = DataAccess.CStr(pRow("ReparaturNr"))
                ReparaturSuchwort = DataAccess.CStr(pRow("ReparaturSuchwort"))
                ProjektNr = DataAccess.CStr(pRow("ProjektNr"))
                ProjektSuchwort = DataAccess.CStr(pRow("ProjektSuchwort"))
                Mitarbeiter = DataAccess.CStr(pRow("Mitarbeiter"))

                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Inserts the current values as a new row, then replaces this object with what the
        ''' database stored, so afterwards RecordNr and all other properties reflect the saved row.
        ''' </summary>
        Public Function InsertToDB(ByVal pDA As DataAccess, ByRef prefstrErrMsg As String) As Boolean
            InsertToDB = False

            prefstrErrMsg = ""

            Try
                Dim strSQL As String

                ' RecordNr is left out of the column list because the database supplies it.
                strSQL = "insert into " & pDA.GetTableName(Tat_Taetigkeiten.DBNAME, Tat_Taetigkeiten.TABLENAME) & " (KundenNr, KundenArt, KundenAdr, Datum, Uhrzeit, Titel, Tätigkeit, ReparaturNr, ReparaturSuchwort, ProjektNr, ProjektSuchwort, Mitarbeiter)"
                strSQL &= " values (@KundenNr, @KundenArt, @KundenAdr, @Datum, @Uhrzeit, @Titel, @Tätigkeit, @ReparaturNr, @ReparaturSuchwort, @ProjektNr, @ProjektSuchwort, @Mitarbeiter)"

                ' Parameter names match the @ placeholders without the prefix; DataAccess is
                ' relied on to bind them by that name.
                Dim paramsDict As New Dictionary(Of String, Object)
                paramsDict.Add("KundenNr", KundenNr)
                paramsDict.Add("KundenArt", KundenArt)
                paramsDict.Add("KundenAdr", KundenAdr)
                paramsDict.Add("Datum", Datum)
                paramsDict.Add("Uhrzeit", Uhrzeit)
                paramsDict.Add("Titel", Titel)
                paramsDict.Add("Tätigkeit", Tätigkeit)
                paramsDict.Add("ReparaturNr", ReparaturNr)
                paramsDict.Add("ReparaturSuchwort", ReparaturSuchwort)
                paramsDict.Add("ProjektNr", ProjektNr)
                paramsDict.Add("ProjektSuchwort", ProjektSuchwort)
                paramsDict.Add("Mitarbeiter", Mitarbeiter)

                pDA.DBNonQuery(Tat_Taetigkeiten.DBNAME, strSQL, paramsDict)

                ' The database assigns RecordNr, so the highest number is read back after the insert.
                Dim dsNr = pDA.DBSelectDS(Tat_Taetigkeiten.DBNAME, "SELECT MAX(RecordNr) FROM " & pDA.GetTableName(Tat_Taetigkeiten.DBNAME, Tat_Taetigkeiten.TABLENAME), Nothing)
                RecordNr = DataAccess.CInt(dsNr.Tables(0).Rows(0)(0))

                ' Reloading goes through ReadFromDB, which clears the object and returns False if
                ' the new number cannot be found, so a failed reload makes the whole insert report
                ' failure with its message.
                If Not ReadFromDB(pDA, RecordNr, prefstrErrMsg) Then Exit Function

                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Loads the row with the given RecordNr; returns False with an empty message when no row
        ''' matches, and False with the exception text on error.
        ''' </summary>
        Public Function ReadFromDB(ByVal pDA As DataAccess, ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Boolean
            ReadFromDB = False

            prefstrErrMsg = ""

            Try
                ' Clearing first means no values from an earlier record survive into a partially
                ' loaded one.
                Clear()

                Dim strSQL = GetSQLReadString(pDA) & _
                  " Where RecordNr=@RecordNr"

                Dim paramsDict As New Dictionary(Of String, Object)
                paramsDict.Add("RecordNr", pintRecordNr)
                Dim ds = pDA.DBSelectDS(DBNAME, strSQL, paramsDict)

                ' Only the first returned row is used.
                If ds.Tables(0).Rows.Count > 0 Then
                    If Not InitByDataRow(ds.Tables(0).Rows(0), prefstrErrMsg) Then Exit Function

                    Return True
                End If
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            Finally
                ' Checks the function's own return variable, which Return True has already set, so
                ' on a missing row, an exception or a failed InitByDataRow the object ends up
                ' cleared and never half-filled.
                If Not ReadFromDB Then Clear()
            End Try
        End Function

        ''' <summary>
        ''' Finds the activity for a Word document by customer, project and repair keys plus a path
        ''' match in the Tätigkeit text, using the same clear-on-failure rule as the RecordNr
        ''' overload.
        ''' </summary>
        Public Function ReadFromDB(ByVal pDA As DataAccess, ByVal pstrDateiPfad As String, ByVal pstrKundenArt As String, ByVal pstrKundenNr As String, _
                                   ByVal pstrProjektNr As String, ByVal pstrReparaturNr As String, ByRef prefstrErrMsg As String) As Boolean
            ReadFromDB = False

            prefstrErrMsg = ""

            Try
                Clear()

                Dim strSQL As String = GetSQLReadString(pDA)

                ' An empty key widens its condition to also match NULL; with pstrKundenNr = "" the
                ' clause becomes "([KundenNr] = @KundenNr or [KundenNr] is null)", while a given
                ' number must match exactly.
                strSQL &= " where ([KundenNr] = @KundenNr" & _
                  If(String.IsNullOrEmpty(pstrKundenNr), " or [KundenNr] is null)", ")")
                strSQL &= " and ([KundenArt] = @KundenArt" & _
                  If(String.IsNullOrEmpty(pstrKundenArt), " or [KundenArt] is null)", ")")
                strSQL &= " and ([ProjektNr] = @ProjektNr" & _
                  If(String.IsNullOrEmpty(pstrProjektNr), " or [ProjektNr] is null)", ")")
                strSQL &= " and ([ReparaturNr] = @ReparaturNr" & _
                  If(String.IsNullOrEmpty(pstrReparaturNr), " or [ReparaturNr] is null)", ")")

                ' The parameter is named Taetigkeit rather than after the column; it must stay in
                ' step with the dictionary key below.
                strSQL &= " and ([Tätigkeit] like @Taetigkeit)"

                Dim paramsDict As New Dictionary(Of String, Object)
                paramsDict.Add("KundenNr", pstrKundenNr)
                paramsDict.Add("KundenArt", pstrKundenArt)
                paramsDict.Add("ProjektNr", pstrProjektNr)
                paramsDict.Add("ReparaturNr", pstrReparaturNr)
                ' Mid(…, 2) drops the first character of the path; for "C:\Docs\a.docx" the
                ' pattern is "Word: %:\Docs\a.docx%", so any Tätigkeit text starting with "Word: "
                ' and containing the rest of the path matches.
                paramsDict.Add("Taetigkeit", "Word: %" & Mid(pstrDateiPfad, 2) & "%")

                Dim ds = pDA.DBSelectDS(DBNAME, strSQL, paramsDict)

                ' With no ORDER BY, which row comes first when several match is left to the
                ' database.
                If ds.Tables(0).Rows.Count > 0 Then
                    If Not InitByDataRow(ds.Tables(0).Rows(0), prefstrErrMsg) Then Exit Function

                    Return True
                End If
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            Finally
                If Not ReadFromDB Then Clear()
            End Try
        End Function

        ''' <summary>
        ''' Writes every property except RecordNr back to the row with this RecordNr; success means
        ''' only that the statement ran without an exception.
        ''' </summary>
        Public Function UpdateInDB(ByVal pDA As DataAccess, ByRef prefstrErrMsg As String) As Boolean
            UpdateInDB = False

            prefstrErrMsg = ""

            Try
                'auf ungültige Eingabewerte mit Exception reagieren
                If RecordNr <= 0 Then Throw New ArgumentException("Ungültige RecordNr: 0", "Tat_Tätigkeiten.RecordNr")

                Dim strSQL = "update " & pDA.GetTableName(DBNAME, TABLENAME)

                strSQL &= " set KundenNr=@KundenNr, KundenArt=@KundenArt, KundenAdr=@KundenAdr, Datum=@Datum, Uhrzeit=@Uhrzeit,"
                strSQL &= " Titel=@Titel, Tätigkeit=@Tätigkeit, ReparaturNr=@ReparaturNr, ReparaturSuchwort=@ReparaturSuchwort,"
                strSQL &= " ProjektNr=@ProjektNr, ProjektSuchwort=@ProjektSuchwort, Mitarbeiter=@Mitarbeiter"
                strSQL &= " where RecordNr=@RecordNr"

                Dim paramsDict As New Dictionary(Of String, Object)
                paramsDict.Add("KundenNr", KundenNr)
                paramsDict.Add("KundenArt", KundenArt)
                paramsDict.Add("KundenAdr", KundenAdr)
                paramsDict.Add("Datum", Datum)
                paramsDict.Add("Uhrzeit", Uhrzeit)
                paramsDict.Add("Titel", Titel)
                paramsDict.Add("Tätigkeit", Tätigkeit)
                paramsDict.Add("ReparaturNr", ReparaturNr)
                paramsDict.Add("ReparaturSuchwort", ReparaturSuchwort)
                paramsDict.Add("ProjektNr", ProjektNr)
                paramsDict.Add("ProjektSuchwort", ProjektSuchwort)
                paramsDict.Add("Mitarbeiter", Mitarbeiter)
                paramsDict.Add("RecordNr", RecordNr)

                pDA.DBNonQuery(DBNAME, strSQL, paramsDict)

                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function
    End Class

#Region "Klassen für Anzeige der Bilder in Vormaske"
    ''' <summary>
    ''' One picture entry; the same class serves repair and project pictures, and IstReparatur
    ''' records which source filled it.
    ''' </summary>
    Public Class VormaskeBild
        ''' <summary>
        ''' Table name shared by both picture databases; only the database key from GetDBName
        ''' differs.
        ''' </summary>
        Public Const TABLENAME As String = "Bilder"
        Public Property IstReparatur As Boolean
        Public Property RecordNr As Integer
        ''' <summary>
        ''' Holds the repair number or the project number, read from RepNr or PrjNr depending on
        ''' IstReparatur.
        ''' </summary>
        Public Property Nr() As String              'Reparatur- oder Projekt-Nr
        Public Property Dateiname As String
        Public Property Notizen As String

        Public Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            IstReparatur = False
            RecordNr = 0
            Nr = ""
            Dateiname = ""
            Notizen = ""
        End Sub

        ''' <summary>
        ''' Assigns every property from pSource; a Nothing source throws.
        ''' </summary>
        Public Sub Copy(ByVal pSource As VormaskeBild)
            IstReparatur = pSource.IstReparatur
            RecordNr = pSource.RecordNr
            Nr = pSource.Nr
            Dateiname = pSource.Dateiname
            Notizen = pSource.Notizen
        End Sub

        ''' <summary>
        ''' Lists pictures whose file name ends with the given name minus its first character.
        ''' </summary>
        Public Shared Function GetBilderListeByDateiname(ByVal pDA As DataAccess, _
                                                         ByVal pbolIstReparatur As Boolean, _
                                                         ByVal pstrDateiname As String, _
                                                         ByRef prefstrErrMsg As String) As List(Of VormaskeBild)
            GetBilderListeByDateiname = New List(Of VormaskeBild)
            prefstrErrMsg = ""

            Try
                Dim strSQLWhere As String = "WHERE Dateiname LIKE @Dateiname"
                Dim paramsDict As New Dictionary(Of String, Object)
                ' Only a leading wildcard is added, so "C:\pic\a.jpg" becomes "%:\pic\a.jpg" and
                ' matches stored names with any first part that end in ":\pic\a.jpg".
                paramsDict.Add("Dateiname", "%" & Mid(pstrDateiname, 2))

                Return GetBilderListe(pDA, pbolIstReparatur, prefstrErrMsg, strSQLWhere, paramsDict)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Lists pictures linked to one repair or project number by exact match on RepNr or PrjNr.
        ''' </summary>
        Public Shared Function GetBilderListeByNr(ByVal pDA As DataAccess, _
                                                  ByVal pbolIstReparatur As Boolean, _
                                                  ByVal pstrNr As String, _
                                                  ByRef prefstrErrMsg As String) As List(Of VormaskeBild)
            GetBilderListeByNr = New List(Of VormaskeBild)
            prefstrErrMsg = ""

            Try
                ' For a repair this yields "WHERE RepNr=@Nr", otherwise "WHERE PrjNr=@Nr".
                Dim strSQLWhere As String = "WHERE " & If(pbolIstReparatur, "Rep", "Prj") & "Nr=@Nr"
                Dim paramsDict As New Dictionary(Of String, Object)
                paramsDict.Add("Nr", pstrNr)

                Return GetBilderListe(pDA, pbolIstReparatur, prefstrErrMsg, strSQLWhere, paramsDict)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Runs the select with an optional filter, ordered by the number column, and builds one
        ''' VormaskeBild per row; on any failure it returns an empty list and sets prefstrErrMsg, so
        ''' callers should test the message rather than the list length.
        ''' </summary>
        Public Shared Function GetBilderListe(ByVal pDA As DataAccess, _
                                              ByVal pbolIstReparatur As Boolean, _
                                              ByRef prefstrErrMsg As String, _
                                              Optional ByVal pstrSQLWhere As String = "", _
                                              Optional ByVal pParamsDict As Dictionary(Of String, Object) = Nothing) As List(Of VormaskeBild)
            GetBilderListe = New List(Of VormaskeBild)
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = GetSQLReadString(pDA, pbolIstReparatur)
                If Not String.IsNullOrEmpty(pstrSQLWhere) Then
                    ' A filter given without the keyword gets " WHERE " added, so "RepNr=@Nr" and
                    ' "WHERE RepNr=@Nr" both produce a valid clause.
                    If Not pstrSQLWhere.Trim.ToLower.StartsWith("where ") Then
                        strSQL &= " WHERE "
                    End If

                    strSQL &= " " & pstrSQLWhere
                End If
                strSQL &= " ORDER BY " & If(pbolIstReparatur, "Rep", "Prj") & "Nr"
                ' The same GetDBName key picks both the physical table name and the database the
                ' query runs against.
                Dim ds = pDA.DBSelectDS(GetDBName(pbolIstReparatur), strSQL, pParamsDict)

                Dim lstReturn As New List(Of VormaskeBild)

                For Each row In ds.Tables(0).Rows
                    Dim objVormaskeBild As New VormaskeBild

                    ' Exit Function returns the empty list assigned at the top, not lstReturn, so
                    ' one bad row discards all rows read so far.
                    If Not objVormaskeBild.InitByDataRow(row, pbolIstReparatur, prefstrErrMsg) Then Exit Function

                    lstReturn.Add(objVormaskeBild)
                Next

                Return lstReturn
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Database key for the picture table: "Repara" for repairs, "Projek" for projects.
        ''' </summary>
        Public Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String
            GetDBName = If(pbolIstReparatur, "Repara", "Projek")
        End Function

        Private Shared Function GetSQLReadString(ByVal pDA As DataAccess, ByVal pbolIstReparatur As Boolean) As String
            GetSQLReadString = "SELECT RecordNr, " & If(pbolIstReparatur, "Rep", "Prj") & "Nr, Dateiname, Notizen" & _
                " FROM " & pDA.GetTableName(GetDBName(pbolIstReparatur), TABLENAME)
        End Function

        ''' <summary>
        ''' Fills this entry from one row, taking the number from the column that matches
        ''' pbolIstReparatur; a missing column or failed conversion returns False with the exception
        ''' text.
        ''' </summary>
        Private Function InitByDataRow(ByVal pRow As DataRow, ByVal pbolIstReparatur As Boolean, ByRef prefstrErrMsg As String) As Boolean
            InitByDataRow = False
            prefstrErrMsg = ""

            Try
                IstReparatur = pbolIstReparatur

                RecordNr = DataAccess.CInt(pRow("RecordNr"))
                Nr = DataAccess.CStr(pRow(If(pbolIstReparatur, "Rep", "Prj") & "Nr"))
                Dateiname = DataAccess.CStr(pRow("Dateiname"))
                Notizen = DataAccess.CStr(pRow("Notizen"))

                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function
    End Class
#End Region
End Namespace
