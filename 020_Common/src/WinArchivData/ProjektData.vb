' Reads and writes the archive's data: call-list entries, their reminders, activities
' (Tätigkeiten), pictures, addresses, projects and repairs, open items, archive categories and the
' archive settings. Every query goes through the shared AppSettings.DataAccess, which turns a
' logical database key such as "Projek", "Repara", "Tat", "OP", "Velvelor" or an address key like
' "SKunde" plus a table name into a physical table, and takes SQL with named parameters from a
' dictionary. Numbers that come in carry a one-letter prefix: K/L/I/A/S for the address type, P/R
' for project or repair, which Left/Mid split off before querying. Several methods also read
' shared settings, namely the current address type (KundeLieferantInteressent) and number, the
' company Stichtag and DocumentsPath, so results depend on which address is currently selected.
' Saving is chained: a call or activity is stored first so that it has a RecordNr, and only then
' is its reminder written.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs

Namespace WinArchivData
''' <summary>
''' All members are Shared and the class keeps no state of its own. Most methods report failure
''' through a ByRef error text that they set to empty at the start, so callers test that text for
''' emptiness. The value returned on failure differs from method to method: an empty list, Nothing,
''' False or 0. A few methods show a message box instead.
''' </summary>
Public Class ProjektData

    ''' <summary>
    ''' löscht Einträge der Anrufliste anhand ihrer RecordNr (in einer Transaktion)
    ''' </summary>
    ''' <param name="plisAnruflisteRecordNr">RecordNr der zu löschenden Anrufe</param>
    ''' <param name="prefstrErrorText">Fehlermeldung</param>
    Public Shared Sub DeleteDataAnrufListe(plisAnruflisteRecordNr As IEnumerable(Of Integer), ByRef prefstrErrorText As String)
        ' The text is cleared first so that an empty string after the call means every delete
        ' succeeded.
        prefstrErrorText = ""

        ' An exception from the repository, the scope or the enumeration ends up in the catch
        ' below as message text.
        Try
            ' One repository instance serves every delete of this call.
            Dim da As New AnruflisteRepository(AppSettings.DataAccess)

            ' All deletes share one transaction scope. Complete is only reached after every Delete
            ' has left the error text empty, so the early Return leaves the Using block with the
            ' scope never completed. An empty sequence skips the loop and completes an empty
            ' scope.
            Using scope As ITransactionScope = TransactionScopeFactory.CreateScope()
                For Each intRecordNr As Integer In plisAnruflisteRecordNr
                    ' Delete reports a failure through the ByRef text, not by throwing, so the
                    ' text has to be checked after each record.
                    da.Delete(intRecordNr, prefstrErrorText)
                    ' The first failing record stops the loop, and its message stays in
                    ' prefstrErrorText for the caller.
                    If Not String.IsNullOrEmpty(prefstrErrorText) Then
                        Return
                    End If
                Next

                ' Complete sits inside the Using block, so disposal happens after completion.
                scope.Complete()
            End Using

        Catch ex As Exception
            ' ErrorHelper formats the exception into the same text channel that the repository
            ' uses.
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' löscht Bilder bei Löschung der Verknüpfung im Archiv
    ''' (z.B. alle SKunde wenn ein Bild in der Verknüpfung gelöscht wurde), 
    ''' Bilder in Vormaske oder Stamm bleibt bestehen
    ''' </summary>
    ''' <param name="pstrBildDateiPfad">Dateiname des Bildes</param>
    '''----------------------------------------------------------------------------------------------------
    Public Shared Sub DeleteDataBilder(ByVal pstrBildDateiPfad As String, ByRef prefstrErrorText As String)

        ' The error text is only overwritten when an exception occurs.
        prefstrErrorText = String.Empty
        Try
            ' The shared DataAccess is used directly here, without a repository.
            Dim da As DataAccess = AppSettings.DataAccess

            ' These are the logical keys of every Bilder table: project, repair and the five
            ' address types. A link is removed from all of them, whichever one actually holds it.
            Dim lisTableNames As New List(Of String) From {
                "Projek", "Repara",
                "SKunde", "SLiefe",
                "SArchi", "SInter", "SAdres"
            }

            ' The tables are processed one at a time without a transaction. If one fails, the
            ' remaining tables are skipped, and deletes already run in earlier tables stay in
            ' effect.
            For Each strTable As String In lisTableNames
                ' Only the physical table name changes between iterations; the WHERE clause and
                ' the parameter are the same each time.
                Dim strSql As String = "delete from " + da.GetTableName(strTable, "Bilder") + " where Dateiname like @Dateiname"

                ' A new dictionary is built for each table, so the same parameter name can be
                ' added again without a duplicate-key error.
                Dim dic As New Dictionary(Of String, Object)
                ' Mid(..., 2) drops the first character of the path, and the leading % makes the
                ' pattern an ends-with match, so a stored name with any first character matches.
                ' "[" is escaped first because the brackets inserted for "_" and "%" would
                ' otherwise be escaped a second time. Example: "D:\Bilder\a_b.jpg" becomes
                ' "%:\Bilder\a[_]b.jpg".
                dic.Add("Dateiname", "%" + Mid(pstrBildDateiPfad, 2).Replace("[", "[[]").Replace("_", "[_]").Replace("%", "[%]"))

                ' DBNonQuery gets the logical key, so each statement runs against the database
                ' that owns that Bilder table.
                da.DBNonQuery(strTable, strSql, dic)

            Next

        Catch ex As Exception
            ' Only the plain exception message is passed on here, not the formatted text from
            ' ErrorHelper.
            prefstrErrorText = ex.Message

        End Try

    End Sub

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' löscht Datensätze im Archiv
    ''' </summary>
    ''' <param name="pTätigkeiten">Tätigkeiten-Ids (Primary-Key des Datensatzes in der DB)</param>
    ''' <returns>gelöscht oder nicht</returns>
    '''----------------------------------------------------------------------------------------------------
    Public Shared Function DeleteDataTätigkeiten(ByVal pTätigkeiten As ObservableCollection(Of Object), Optional ByRef pstrErrorText As String = "") As Boolean

        ' Two DELETE statements are built side by side: one removes the activities, the other
        ' removes the reminders linked to them through RecNrTaetigkeiten.
        Try
            ' Both statements open a parenthesis here, which is closed after the trailing " or "
            ' has been cut off.
            Dim strSqlTaetig As String = "delete from " + AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") + " where ("
            Dim strSqlErinn As String = "delete from " + AppSettings.DataAccess.GetTableName("Tat", "Erinnerungen") + " where ("
            Dim dicTaetig As New Dictionary(Of String, Object)
            Dim dicErinn As New Dictionary(Of String, Object)
            ' The counter numbers the parameters and also shows afterwards whether the collection
            ' was empty.
            Dim intCount As Integer = 0

            ' Each element is converted to Tätigkeit. An element of another type throws
            ' InvalidCastException, which the catch turns into False.
            For Each tät As Tätigkeit In pTätigkeiten
                intCount += 1
                ' The parameters are numbered so that their names stay unique. With two activities
                ' the clause reads "(RecordNr=@RecordNr1 or RecordNr=@RecordNr2 or " before it is
                ' trimmed.
                strSqlTaetig += "RecordNr=@RecordNr" + intCount.ToString + " or "
                dicTaetig.Add("RecordNr" + intCount.ToString, tät.RecordNr)

                ' The reminder statement uses the same numbering and the same RecordNr values, so
                ' both statements cover exactly the same activities.
                strSqlErinn += "RecNrTaetigkeiten=@RecNrTaetigkeiten" + intCount.ToString + " or "
                dicErinn.Add("RecNrTaetigkeiten" + intCount.ToString, tät.RecordNr)
            Next

            ' With nothing to delete, the method returns True without touching the database, which
            ' also avoids running "where ()".
            If intCount = 0 Then
                Return True
            End If

            ' The trailing " or " is four characters long. Cutting three of them leaves a single
            ' space before the ")" that is added below, for example "...@RecordNr2 )".
            If strSqlTaetig.Trim.EndsWith("or") Then
                strSqlTaetig = strSqlTaetig.Substring(0, strSqlTaetig.Length - 3)
            End If

            If strSqlErinn.Trim.EndsWith("or") Then
                strSqlErinn = strSqlErinn.Substring(0, strSqlErinn.Length - 3)
            End If

            strSqlTaetig += ")"
            strSqlErinn += ")"

            ' Activities are deleted before their reminders, and the two statements run without a
            ' transaction. If the second one fails, the activities are already gone while the
            ' method returns False.
            AppSettings.DataAccess.DBNonQuery("Tat", strSqlTaetig, dicTaetig)
            AppSettings.DataAccess.DBNonQuery("Tat", strSqlErinn, dicErinn)

            Return True

        Catch ex As Exception
            ' The error text is only written on failure and never cleared on success, so callers
            ' should rely on the return value.
            pstrErrorText = ex.Message
            Return False

        End Try

    End Function

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' lädt die Archiv-Kategorien aus der Datenbank und gibt diese als Liste zurück
    ''' </summary>
    ''' <returns>Liste der Archiv-Kategorien</returns>
    '''--------------------------------------------------------------------------------
    Public Shared Function GetArchivKategorien(ByVal penuKategorieArt As ArchivKategorie.EnumKategorieArt, Optional ByRef prefstrErrorText As String = "") As List(Of ArchivKategorie)

        ' The list is filled row by row and returned only if every row converts without an
        ' exception.
        Dim AChivKategorien As New List(Of ArchivKategorie)
        prefstrErrorText = ""

        Try
            ' Without a kind filter the statement reads the whole table.
            Dim strSql As String = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Velvelor", "ArchivKategorien")
            ' EnumKategorieArt is tested with HasFlag. Alle skips filtering entirely. Each set
            ' flag adds a LIKE on the first letter of KategorieNr, and when both are set they are
            ' joined by OR: "WHERE KategorieNr LIKE 'E%' OR KategorieNr LIKE 'I%'". If neither
            ' flag is set, no WHERE is added and every row is returned.
            If penuKategorieArt <> ArchivKategorie.EnumKategorieArt.Alle Then
                If penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Eigene) Then
                    ' The WHERE-or-OR choice is made by looking at the statement built so far,
                    ' which lets the two flag blocks run in either order.
                    strSql += " " + If(strSql.Contains("WHERE") = False, "WHERE", "OR")
                    strSql += " KategorieNr LIKE 'E%'" ' offset 1 means E01, E02, usw.
                End If

                If penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Intern) Then
                    strSql += " " + If(strSql.Contains("WHERE") = False, "WHERE", "OR")
                    strSql += " KategorieNr LIKE 'I%'" ' offset 0 means I00, or Angebot, Besprechung, Rechnung, usw.
                End If

            End If
            ' Sorting by Reihenfolge makes the list order the display order.
            strSql += " ORDER BY Reihenfolge"

            ' DBSelectDS is called with Nothing as its parameters because the filter uses literals
            ' only.
            Dim daten As DataSet = AppSettings.DataAccess.DBSelectDS("Velvelor", strSql, Nothing)
            Dim drCount As Integer = daten.Tables(0).Rows.Count
            For Each dr As DataRow In daten.Tables(0).Rows 'schnell !!
                ' The icon path is only kept if the file exists on this machine right now;
                ' otherwise the category is returned with an empty IconPath.
                Dim strIconPath As String = DataAccess.CStr(dr("IconPath"))
                If Not File.Exists(strIconPath) Then
                    strIconPath = String.Empty
                End If

                ' The columns are read through DataAccess's own CStr, CInt and CBool helpers, not
                ' the VB conversion functions.
                Dim Kategorie As New ArchivKategorie With {
                    .Bezeichnung = DataAccess.CStr(dr("Bezeichnung")),
                    .Dateiordner = DataAccess.CStr(dr("Dateiordner")),
                    .IconPath = strIconPath,
                    .Reihenfolge = DataAccess.CInt(dr("Reihenfolge")),
                    .Typ = DataAccess.CStr(dr("Typ")),
                    .KategorieNr = DataAccess.CStr(dr("KategorieNr")),
                    .Ausblenden = DataAccess.CBool(dr("Ausblenden")),
                    .SortierungBarcodeDrucken = DataAccess.CInt(dr("SortierungBarcodeDrucken"))
                }

                AChivKategorien.Add(Kategorie)
            Next

            Return AChivKategorien

        Catch ex As Exception
            prefstrErrorText = ex.Message
            ' On error the method returns a new empty list, not Nothing, so callers can iterate
            ' without a check and must look at the error text to tell a failure from an empty
            ' table.
            Return New List(Of ArchivKategorie)

        End Try

    End Function

    ''' <summary>
    ''' Lese alle Anruflisten einer KundeNr, ProjektNr oder ReparaturNr
    ''' </summary>
    ''' <param name="pstrKundenNr">KundenNr P/L/I/S/A1234</param>
    ''' <param name="pstrPrjRepNr">ProjektNr oder ReparaturNr</param>
    ''' <param name="pbolNurAnrufeMitNotiz">sortiert DB-Datensätze aus</param>
    ''' <param name="pdatStichtag">Stichtag für die Firma</param>
    ''' <returns>sortierte Liste der Anrufe (zuletzt geführte Gespräche in Kopf der Liste)</returns>
    Public Shared Function GetDataAnrufliste(pstrKundenNr As String, pstrPrjRepNr As String,
                                             pbolNurAnrufeMitNotiz As Boolean, pdatStichtag As Date?,
                                             ByRef prefstrErrorText As String) As List(Of Anrufliste)
        ' This method reads the call list for one address, project or repair; the steps below
        ' choose the query and then filter the result.
        prefstrErrorText = ""
        Try
            ' The address number is split into its type letter and the bare number, for example
            ' "K1234" gives "K" and "1234".
            Dim strKundIntLieferA As String = Left(pstrKundenNr, 1)
            Dim strKundNr As String = Mid(pstrKundenNr, 2)
            ' Only an "R" prefix means repair; any other prefix is treated as a project. For
            ' example "R12" reads repair "12" and "P0815" reads project "0815".
            Dim bolIstReparatur As Boolean = (Left(pstrPrjRepNr, 1) = "R")
            Dim strPrjRepNr As String = Mid(pstrPrjRepNr, 2)
            ' lisRes stays a lazy sequence until ToList at the end, so the Where filters below
            ' only run at that point.
            Dim lisRes As IEnumerable(Of Anrufliste)
            Dim da As New AnruflisteRepository(AppSettings.DataAccess)

            ' This test comes before the prefix decision, so an empty or Nothing project/repair
            ' number is never taken as a project.
            If String.IsNullOrEmpty(pstrPrjRepNr) Then
                ' select where ProjektNr/ReparaturNr=NULL
                lisRes = da.GetListByKundenNr(strKundNr, strKundIntLieferA, prefstrErrorText, 0) _
                    .Where(Function(al) String.IsNullOrEmpty(al.ProjektNr) And String.IsNullOrEmpty(al.ReparaturNr))
            ElseIf bolIstReparatur Then
                ' With a project or repair number the address number is not used; the repository
                ' selects by that number alone.
                lisRes = da.GetListByReparaturNr(strPrjRepNr, prefstrErrorText, 0)
            Else
                lisRes = da.GetListByProjektNr(strPrjRepNr, prefstrErrorText, 0)
            End If

            ' The repositories report failure through the text, and in that case an empty list is
            ' returned instead of a partial one.
            If Not String.IsNullOrEmpty(prefstrErrorText) Then
                Return New List(Of Anrufliste)
            End If

            ' With pbolNurAnrufeMitNotiz, calls without a note are dropped.
            If pbolNurAnrufeMitNotiz Then
                lisRes = lisRes.Where(Function(al) Not String.IsNullOrEmpty(al.Notiz))
            End If
            If pdatStichtag.HasValue Then
                ' When a Stichtag is given, calls without a Datum are dropped. Without a Stichtag
                ' they are kept.
                lisRes = lisRes.Where(Function(al) al.Datum.HasValue AndAlso al.Datum.Value >= pdatStichtag.Value)
            End If

            ' Newest calls come first. Calls with no Datum sort after every dated call, because
            ' Nothing counts as smaller than any date.
            Return lisRes.OrderByDescending(Function(al) al.Datum).ToList

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Anrufliste)
        End Try

    End Function

    ''' <summary>
    ''' Lese die Erinnerung zu einem Anruf
    ''' </summary>
    ''' <param name="pstrAnruflisteGUID">GUID des Anrufs</param>
    ''' <param name="prefstrErrorText">Fehlermeldung</param>
    ''' <returns>Erinnerung (oder NULL, wenn keine Erinnerung existiert)</returns>
    Public Shared Function GetDataAnruflisteErinnerung(pstrAnruflisteGUID As String, ByRef prefstrErrorText As String) As Erinnerung
        ' This method returns the reminder attached to one call, looked up by the call's GUID.
        prefstrErrorText = ""

        Try
            ' An empty GUID returns Nothing without a database access, which looks the same to the
            ' caller as "no reminder exists", and the error text stays empty.
            If String.IsNullOrEmpty(pstrAnruflisteGUID) Then
                Return Nothing
            End If

            Dim da As ErinnerungRepository = New ErinnerungRepository(AppSettings.DataAccess)
            ' Calls are linked to their reminder by GUID, while activities use RecNrTaetigkeiten
            ' (see GetDataTätigkeitenErinnerung).
            Return da.GetByAnruflisteGUID(pstrAnruflisteGUID, prefstrErrorText)

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' lädt die Benutzer-Namen in eine Komboboxen auf die MainWindow
    ''' </summary>
    ''' <returns>Liste der Benutzer-Namen</returns>
    Public Shared Function GetDataBenutzer() As List(Of String)

        ' The list collects the user names in the order the query returns them.
        Dim Benutzer As New List(Of String)
        Dim daten As New DataSet

        Try
            Dim dic As New Dictionary(Of String, Object)

            ' The user names come from the Passwd table in alphabetical order.
            Dim strSql As String = "SELECT Name FROM " & AppSettings.DataAccess.GetTableName("Velvelor", "Passwd") & " ORDER BY Name"

            ' An empty parameter dictionary is passed because the statement has no parameters.
            daten = AppSettings.DataAccess.DBSelectDS("Velvelor", strSql, dic)
            Dim drCount As Integer = daten.Tables(0).Rows.Count
            For Each dr As DataRow In daten.Tables(0).Rows 'schnell !!

                Benutzer.Add(dr("Name").ToString)

            Next

            Return Benutzer

        Catch ex As Exception
            ' Errors are swallowed and give an empty list, so the caller cannot tell a failure
            ' from a table with no users.
            Return New List(Of String)

        End Try

    End Function

    ''' <summary>
    ''' lädt die Benutzernummer des eigenen Logins
    ''' </summary>
    ''' <returns>Nr.</returns>
    Public Shared Function GetDataBenutzerNummer(pstrBenutzer As String) As Integer

        ' This method looks up a user's number by name.
        Try
            Dim dic As New Dictionary(Of String, Object)

            ' The name must match exactly. Since every returned row has the same Name, the ORDER
            ' BY does not decide which row comes last.
            Dim strSql As String = "SELECT Nummer FROM " & AppSettings.DataAccess.GetTableName("Velvelor", "Passwd") & " WHERE Name=@Name " & " ORDER BY Name"
            dic.Add("Name", pstrBenutzer)

            Dim daten As DataSet = AppSettings.DataAccess.DBSelectDS("Velvelor", strSql, dic)
            Dim drCount As Integer = daten.Tables(0).Rows.Count

            ' Zero is the result both when no user matches and when the lookup fails;
            ' SetDataAnrufliste stores it unchecked.
            Dim intBenuNr As Integer = 0
            ' If several users share the name, the Nummer of the last row returned wins.
            For Each dr As DataRow In daten.Tables(0).Rows 'schnell !!

                ' CInt on a DBNull value throws, and that also ends in 0 through the catch.
                intBenuNr = CInt(dr("Nummer"))

            Next
            Return intBenuNr

        Catch ex As Exception
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' lädt die Bilder zu einem Projekt/Kunden aus der Datenbank 
    ''' (Bezeichnung der Bilder und Namen der Datei)
    ''' </summary>
    ''' <returns>Liste der Bilder zur PrjNr</returns>
    Public Shared Function GetDataBilder(pstrPrjRepNr As String, pstrKundenNr As String, ByRef prefstrErrorText As String) As DataSet

        ' Callers check the error text when this method returns Nothing.
        prefstrErrorText = ""

        Try
            Dim strDbName As String = String.Empty
            Dim strNrSpalte As String = String.Empty
            Dim strNrInhalt As String = String.Empty
            Dim strSql As String
            Dim dic As Dictionary(Of String, Object)

            ' Select Case True runs the first Case that is true, so a project/repair number takes
            ' precedence over an address number when both are given.
            Select Case True

                Case Not String.IsNullOrEmpty(pstrPrjRepNr)
                    ' The prefix chooses both the database key and the key column of its Bilder
                    ' table.
                    Select Case Left(pstrPrjRepNr, 1)
                        Case "P" : strDbName = "Projek" : strNrSpalte = "PrjNr"
                        Case "R" : strDbName = "Repara" : strNrSpalte = "RepNr"
                    End Select
                    ' The number without its prefix is what is stored, for example "P0815"
                    ' searches PrjNr "0815" in the project pictures.
                    strNrInhalt = Mid(pstrPrjRepNr, 2)

                ' All five address tables use the column Kundennr, so only the database key
                ' depends on the prefix. For example "L77" searches SLiefe with Kundennr "77".
                Case Not String.IsNullOrEmpty(pstrKundenNr)
                    Select Case Left(pstrKundenNr, 1)
                        Case "K" : strDbName = "SKunde"
                        Case "L" : strDbName = "SLiefe"
                        Case "A" : strDbName = "SArchi"
                        Case "I" : strDbName = "SInter"
                        Case "S" : strDbName = "SAdres"
                    End Select
                    strNrSpalte = "Kundennr"
                    strNrInhalt = Mid(pstrKundenNr, 2)

            End Select

            ' The column name is used both as the column and as the parameter name, for example
            ' "select * from <table> where PrjNr=@PrjNr".
            strSql = String.Format("select * from {0} where {1}=@{1}",
                                   AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                   strNrSpalte)
            dic = New Dictionary(Of String, Object)
            dic.Add(strNrSpalte, strNrInhalt)

            ' The raw DataSet is returned; its first table holds the matching picture rows.
            Return AppSettings.DataAccess.DBSelectDS(strDbName, strSql, dic)

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
            ' On error the method returns Nothing rather than an empty DataSet.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' sucht Bilder anhand ihrer Notizen
    ''' </summary>
    ''' <param name="pstrKundenNr">Adress-Id (auch Archi, Inter, ...)</param>
    ''' <param name="pstrSearchSubString">search string</param>
    ''' <param name="pstrErrorText">error message or empty string</param>
    ''' <returns>DataSet with table of rows that fit the search string</returns>
    Public Shared Function GetDataBilderFromNotizen(pstrKundenNr As String, pstrSearchSubString As String,
                                       Optional ByRef pstrErrorText As String = "") As DataSet
        ' strSql and daten are only used for building the query and as a placeholder; the result
        ' comes from oDataSet.
        Dim strSql As String = ""
        Dim daten As DataSet = New DataSet
        Dim oDataSet As DataSet = New DataSet

        Try
            ' The dictionary is shared by both search branches, each of which adds its own
            ' parameters.
            Dim dic As New Dictionary(Of String, Object)

            ' With an address number, the method searches that address type's pictures for that
            ' one address. Without one, it searches the project pictures across all projects;
            ' repair pictures are not searched in that case.
            If Not String.IsNullOrEmpty(pstrKundenNr) Then
                ' look in Notizen (what is the comment for this image)
                Dim strTyp As String = Left(pstrKundenNr, 1)
                ' Only the bare number is compared with KundenNr.
                Dim strKundNr As String = Mid(pstrKundenNr, 2)
                Dim strDbName As String = ""
                Select Case strTyp
                    Case "K" : strDbName = "SKunde"
                    Case "L" : strDbName = "SLiefe"
                    Case "A" : strDbName = "SArchi"
                    Case "I" : strDbName = "SInter"
                    Case "S" : strDbName = "SAdres"
                End Select
                ' The statement is built in two parts, but the result is a single WHERE on
                ' KundenNr and Notizen.
                strSql = "select * from " + AppSettings.DataAccess.GetTableName(strDbName, "Bilder") + " where KundenNr=@KundenNr and Notizen"
                strSql += " like @Notizen"

                dic.Add("KundenNr", strKundNr)
                ' The search text is wrapped in % to make a contains-match. Any "%" or "_" the
                ' user types is not escaped here, so those characters act as LIKE wildcards.
                dic.Add("Notizen", "%" + pstrSearchSubString + "%")
                oDataSet = AppSettings.DataAccess.DBSelectDS("SKunde", strSql, dic)

            Else
                ' look in Notizen (what is the comment for this image)
                strSql = "select * from " + AppSettings.DataAccess.GetTableName("Projek", "Bilder") + " where Notizen"
                strSql += " like @Notizen"

                ' Without an address, only Notizen is filtered, so any project picture whose note
                ' contains the text is returned.
                dic.Add("Notizen", "%" + pstrSearchSubString + "%")
                oDataSet = AppSettings.DataAccess.DBSelectDS("Projek", strSql, dic)

            End If

            ' On success the DataSet holds one table of matching picture rows.
            Return oDataSet
        Catch ex As Exception
            pstrErrorText = ex.Message
            ' On error a DataSet without any tables is returned, so callers should check the error
            ' text before reading Tables(0).
            Return New DataSet

        End Try

    End Function

    ''' <summary>
    ''' lädt die Tätigkeiten vom Typ BRIEF (DokuQuelle = Word und Tätigkeit=BRIEF;<filepath>)
    ''' </summary>
    ''' <returns>Liste der eingefügten Briefe des Kunden (aus Tätigkeiten)</returns>
    Public Shared Function GetDataBriefeTätigkeiten(ByRef pDocuInfos As List(Of DocuInfo),
                                       ByVal pstrPrjKundeNr As String,
                                       Optional ByVal pstrPrjNr As String = "",
                                       Optional ByRef pstrErrorText As String = "") As Boolean
        ' This method appends to the caller's list; entries already in it are kept.
        Dim strSql As String = ""
        Dim dic As New Dictionary(Of String, Object)

        Try
            ' This reads every activity of the address, optionally limited to one project. The
            ' letter filter is applied in code below, not in SQL.
            strSql = "select * from " + AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") +
                " where KundenNr=@KundenNr"
            ' The address number is passed on as given, without splitting off a prefix.
            dic.Add("KundenNr", pstrPrjKundeNr)

            ' Without a project number, letters from all projects of the address are included.
            If Not String.IsNullOrEmpty(pstrPrjNr) Then
                strSql += " and ProjektNr=@ProjektNr"
                dic.Add("ProjektNr", pstrPrjNr)
            End If

            ' All activity columns are loaded because Titel and Tätigkeit are tested per row.
            Dim oDataSet As DataSet = AppSettings.DataAccess.DBSelectDS("Tat", strSql, dic)
            For Each oDataRow As DataRow In oDataSet.Tables(0).Rows
                ' A row counts as a letter only if Titel starts with BRIEF, Tätigkeit starts with
                ' WORD: (both tests ignore case), and Tätigkeit contains a ";". Example: "Word:
                ' C:\Briefe\Angebot;Bitte prüfen" gives the file "C:\BRIEFE\ANGEBOT" and the note
                ' "Bitte prüfen".
                If oDataRow("Titel").ToString.ToUpper.StartsWith("BRIEF") AndAlso
                        oDataRow("Tätigkeit").ToString.ToUpper.StartsWith("WORD:") AndAlso
                        oDataRow("Tätigkeit").ToString.Contains(";") Then

                    ' Because a ";" is known to be present, lines(1) always exists. Text after a
                    ' second ";" is ignored.
                    Dim lines() As String = oDataRow("Tätigkeit").ToString.Split(";"c)
                    ' The text is upper-cased before "WORD:" is removed, so the prefix is stripped
                    ' whatever its case, and the stored file name ends up in upper case.
                    Dim strName As String = lines(0).ToUpper
                    strName = strName.Replace("WORD:", "")
                    strName = strName.Trim
                    ' If the path has no extension, each configured letter extension is tried in
                    ' order, and the first one that gives an existing file is appended. If none
                    ' exists, the name stays without an extension.
                    If String.IsNullOrEmpty(Path.GetExtension(strName)) Then
                        For Each extension As String In GlobalSettings.ExtensionsBriefe
                            If File.Exists(strName + extension) Then
                                strName += extension
                                Exit For
                            End If
                        Next
                    End If

                    ' The entry is created through the DocuInfo factory in the Briefe area.
                    Dim DocuInfoNew As DocuInfo = DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Briefe, strName)
                    Dim strNotiz As String = lines(1).Trim
                    If Not String.IsNullOrEmpty(strNotiz) Then
                        ' The note becomes a second line of the display name, marked as coming
                        ' from the activities.
                        DocuInfoNew.Name &= vbNewLine + strNotiz + " (aus Tätigkeiten)"
                    End If

                    ' Entries are de-duplicated by FullName ignoring case, so a letter already in
                    ' the list (for example from a folder scan) keeps its existing entry and note.
                    ' pDocuInfos must not be Nothing; otherwise Find throws and the method returns
                    ' False.
                    If IsNothing(pDocuInfos.Find(Function(fc) fc.FullName.ToUpper = DocuInfoNew.FullName.ToUpper)) Then
                        pDocuInfos.Add(DocuInfoNew)
                    End If
                End If
            Next

            ' True is returned even when no row qualified.
            Return True

        Catch ex As Exception
            pstrErrorText = ex.Message
            Return False

        End Try

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>
    ''' lädt alle Adressen (Kunden, Lieferanten, Interessenten, Archis)
    ''' </summary>
    ''' <returns>Liste der Kunden, Lieferanten, Interessenten, Archis</returns>
    '''--------------------------------------------------------------------------
    Public Shared Function GetDataKundenLieferantInteressentAdressen(ByVal pstrBereich As String,
                                                Optional ByRef pstrErrorText As String = "",
                                                Optional pstrKundenLieferantInteressentNr As String = "") As List(Of KundeAdresse)

        ' Each row becomes one KundeAdresse, tagged with the requested address type.
        Dim Kunden As New List(Of KundeAdresse)
        Dim dic As New Dictionary(Of String, Object)
        Dim daten As DataSet
        Dim strSql As String

        Try
            ' The column list must match the properties filled below, because every listed column
            ' is read by name.
            strSql = "select KundenNr, AdressAnrede, Name1, Name2, Name3, Name4, Straße, NKZ, PLZ1, PLZ2, Ort, Postfach, Telefon1, Telefon2, Telefax, Branche, eMail, Homepage from "
            Dim strArt As String = String.Empty
            ' The one-letter area chooses the address table, and the same letter is stored as
            ' AdressArt on every result.
            Select Case pstrBereich
                Case "K" : strArt = "SKunde"
                Case "L" : strArt = "SLiefe"
                Case "I" : strArt = "SInter"
                Case "A" : strArt = "SArchi"
                Case "S" : strArt = "SAdres"
            End Select
            strSql += AppSettings.DataAccess.GetTableName(strArt, "Adressen")
            ' Without a number, every address of the type is loaded; with a number, only an exact
            ' KundenNr match is loaded.
            If Not String.IsNullOrEmpty(pstrKundenLieferantInteressentNr) Then
                strSql += " where KundenNr=@KundenNr"
                dic.Add("KundenNr", pstrKundenLieferantInteressentNr)
            End If
            ' Results are sorted by Name1 and then Name2.
            strSql += " order by Name1, Name2"

            daten = AppSettings.DataAccess.DBSelectDS(strArt, strSql, dic)
            For Each dr As DataRow In daten.Tables(0).Rows
                ' Every DBNull column becomes "", so the string properties of a returned address
                ' are never set from DBNull.
                Kunden.Add(New KundeAdresse() With {
                    .AdressArt = pstrBereich,
                    .KundenNr = If(IsDBNull(dr("KundenNr")), "", dr("KundenNr").ToString),
                    .AdressAnrede = If(IsDBNull(dr("AdressAnrede")), "", dr("AdressAnrede").ToString),
                    .Name1 = If(IsDBNull(dr("Name1")), "", dr("Name1").ToString),
                    .Name2 = If(IsDBNull(dr("Name2")), "", dr("Name2").ToString),
                    .Name3 = If(IsDBNull(dr("Name3")), "", dr("Name3").ToString),
                    .Name4 = If(IsDBNull(dr("Name4")), "", dr("Name4").ToString),
                    .Straße = If(IsDBNull(dr("Straße")), "", dr("Straße").ToString),
                    .NKZ = If(IsDBNull(dr("NKZ")), "", dr("NKZ").ToString),
                    .PLZ1 = If(IsDBNull(dr("PLZ1")), "", dr("PLZ1").ToString),
                    .PLZ2 = If(IsDBNull(dr("PLZ2")), "", dr("PLZ2").ToString),
                    .Ort = If(IsDBNull(dr("Ort")), "", dr("Ort").ToString),
                    .Postfach = If(IsDBNull(dr("Postfach")), "", dr("Postfach").ToString),
                    .Telefon1 = If(IsDBNull(dr("Telefon1")), "", dr("Telefon1").ToString),
                    .Telefon2 = If(IsDBNull(dr("Telefon2")), "", dr("Telefon2").ToString),
                    .Telefax = If(IsDBNull(dr("Telefax")), "", dr("Telefax").ToString),
                    .Branche = If(IsDBNull(dr("Branche")), "", dr("Branche").ToString),
                    .eMail = If(IsDBNull(dr("eMail")), "", dr("eMail").ToString),
                    .Homepage = If(IsDBNull(dr("Homepage")), "", dr("Homepage").ToString)
                })
            Next

            ' The list may be empty when no address matched.
            Return Kunden

        Catch ex As Exception
            pstrErrorText = ex.Message
            ' On error this method returns Nothing, not an empty list, so callers must check for
            ' it.
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' lädt die Postenliste aus der Datenbank in die Postenliste des angemeldeten Kunden/Lieferant
    ''' </summary>
    Public Shared Sub GetDataOP(pbolProjekt As Boolean, pbolReparatur As Boolean,
                                ByRef pOPInfos As List(Of OPInfo),
                                ByVal pstrPrjKundeNr As String,
                                ByVal pstrDokuTyp As String,
                                Optional ByVal pstrPrjRepNr As String = "",
                                Optional ByRef pstrErrorText As String = "",
                                Optional ByRef pintAnzahlElementeOnly As Integer = -1)
        ' strSql is declared outside the Try, but its value is not used after a failure.
        Dim strSql As String = ""

        ' This method fills the open-item list: the steps below choose a query by document type
        ' and then convert each booking row.
        Try
            Dim dic As Dictionary(Of String, Object)
            Dim oDataSet As DataSet

            Dim strFirma As String
            Dim strNr As String
            Dim strPrjRepNr As String

            ' Only customers (K) and suppliers (L) have booking tables, and the booking table and
            ' the number column are chosen from the currently selected address type.
            Select Case AppSettings.KundeLieferantInteressent
                Case "L"
                    strFirma = "BuchungenLieferanten"
                    strNr = "LieferantNr"
                Case "K"
                    strFirma = "BuchungenKunden"
                    strNr = "KundenNr"
                Case Else
                    strFirma = String.Empty
                    strNr = String.Empty
            End Select
            ' For any other address type the method returns at once with no error: the list is
            ' unchanged and pintAnzahlElementeOnly is not touched.
            If String.IsNullOrEmpty(strFirma) Then
                Return
            End If

            ' The OP tables store ProjektNr with its prefix. "R" is used only when the project
            ' flag is off and the repair flag is on; both flags off still gives "P". For example,
            ' repair "0815" is matched as "R0815".
            strPrjRepNr = "P"
            If Not pbolProjekt Then
                If pbolReparatur Then
                    strPrjRepNr = "R"
                End If
            End If

            ' The document type chooses the query: Nothing for all bookings, OPOrdner(0) for open
            ' invoices, OPOrdner(1) or (2) for open overdue invoices.
            Select Case pstrDokuTyp
                ' In VB, comparing a string with Nothing treats Nothing as "", so this Case also
                ' catches an empty pstrDokuTyp.
                Case Is = Nothing
                    dic = New Dictionary(Of String, Object)
                    dic.Add(strNr, pstrPrjKundeNr)
                    If pstrPrjRepNr = String.Empty Then
                        ' Betrag is aliased as Saldo so that the row loop can read Saldo in every
                        ' branch. Here Saldo is the amount of each single booking, not of the
                        ' invoice.
                        strSql = "SELECT Betrag as Saldo, * FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) & " WHERE (" & strNr & "=@" & strNr & ")"
                        ' The company Stichtag limits the bookings to those dated on or after it.
                        If AppSettings.EinstellungenFirma.Stichtag.HasValue Then
                            strSql += " and (Datum>=@Datum)"
                            dic.Add("Datum", AppSettings.EinstellungenFirma.Stichtag.Value)
                        End If
                        strSql += " ORDER BY RechnungsNr, Datum"
                    Else
                        ' With a project/repair number, the bookings are also limited to that
                        ' prefixed ProjektNr.
                        strSql = "SELECT Betrag as Saldo, * FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) & " WHERE (" & strNr & "=@" & strNr & ")"
                        strSql += " and (ProjektNr=@ProjektNr)"
                        dic.Add("ProjektNr", strPrjRepNr + pstrPrjRepNr)
                        If AppSettings.EinstellungenFirma.Stichtag.HasValue Then
                            strSql += " and (Datum>=@Datum)"
                            dic.Add("Datum", AppSettings.EinstellungenFirma.Stichtag.Value)
                        End If
                        strSql += " ORDER BY RechnungsNr, Datum"
                    End If
                    oDataSet = AppSettings.DataAccess.DBSelectDS("OP", strSql, dic)


                Case GlobalSettings.OPOrdner(0) ' alle
                    ' The subquery sums Betrag per RechnungsNr for the address and keeps invoices
                    ' whose rounded sum is not 0. The join gives each booking row its invoice's
                    ' open balance as Saldo. Example: bookings 250 and -100 give Saldo 150, while
                    ' 100 and -100 drop the invoice. Because of ROUND(...,0), a remainder such as
                    ' 0.40 also counts as settled.
                    strSql = "SELECT SelectOffen.Saldo, OP_" & strFirma & ".* FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) &
                        " INNER JOIN (SELECT RechnungsNr AS RNr, SUM(Betrag) AS Saldo FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) &
                             " WHERE " & strNr & "=@" & strNr & "1 GROUP BY RechnungsNr HAVING ROUND(SUM(Betrag),0) <> 0) AS " &
                             "SELECTOffen ON OP_" & strFirma & ".RechnungsNr = SelectOffen.RNr" &
                              " WHERE (" & strNr & "=@" & strNr & "2) AND (ProjektNr=@ProjektNr) AND (Buchungsart=@Buchungsart) AND (Saldo <> @Saldo)"
                    ' The address number is bound twice under two names because it is used in both
                    ' the subquery and the outer query. ProjektNr is always constrained here, so
                    ' with an empty pstrPrjRepNr the filter is just "P" or "R".
                    dic = New Dictionary(Of String, Object)
                    dic.Add(strNr & "1", pstrPrjKundeNr)
                    dic.Add(strNr & "2", pstrPrjKundeNr)
                    dic.Add("ProjektNr", strPrjRepNr + pstrPrjRepNr)
                    dic.Add("Buchungsart", "Rechnung")
                    dic.Add("Saldo", 0)
                    ' The Stichtag clause is appended after the join conditions, before ORDER BY.
                    If AppSettings.EinstellungenFirma.Stichtag.HasValue Then
                        strSql += " AND (Datum>=@Datum)"
                        dic.Add("Datum", AppSettings.EinstellungenFirma.Stichtag.Value)
                    End If
                    strSql += " ORDER BY RechnungsNr, Datum"
                    oDataSet = AppSettings.DataAccess.DBSelectDS("OP", strSql, dic)

                ' This is the open-invoice query plus the condition that the due date (Datum plus
                ' Fälligkeit days) lies before the database server's current time. Both folders
                ' run the same statement, and the Stichtag is not applied here.
                Case GlobalSettings.OPOrdner(1), GlobalSettings.OPOrdner(2) ' ..ab 1, ohne Skonto ab 10, 20, 30
                    strSql = "SELECT SelectOffen.Saldo, OP_" & strFirma & ".* FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) &
                        " INNER JOIN (SELECT RechnungsNr AS RNr, SUM(Betrag) AS Saldo FROM " & AppSettings.DataAccess.GetTableName("OP", strFirma) &
                             " WHERE " & strNr & "=@" & strNr & "1 GROUP BY RechnungsNr HAVING ROUND(SUM(Betrag),0) <> 0) AS " &
                             "SELECTOffen ON OP_" & strFirma & ".RechnungsNr = SelectOffen.RNr" &
                              " WHERE (" & strNr & "=@" & strNr & "2) AND (ProjektNr=@ProjektNr) AND (Buchungsart=@Buchungsart) AND (Saldo <> @Saldo)" &
                                        " AND DATEADD(""d"", Fälligkeit, Datum) < GetDate()" +
                                        " ORDER BY RechnungsNr, Datum"
                    dic = New Dictionary(Of String, Object)
                    dic.Add(strNr & "1", pstrPrjKundeNr)
                    dic.Add(strNr & "2", pstrPrjKundeNr)
                    dic.Add("ProjektNr", strPrjRepNr + pstrPrjRepNr)
                    dic.Add("Buchungsart", "Rechnung")
                    dic.Add("Saldo", 0)
                    oDataSet = AppSettings.DataAccess.DBSelectDS("OP", strSql, dic)

                ' An unknown type throws. The catch turns it into the error text, and the list
                ' stays unchanged.
                Case Else
                    Throw New ArgumentException("GetDataOP: Ungültiges Funktions-Argument: pstrDokuTyp=" & pstrDokuTyp)

            End Select

            ' Count mode: a caller passing a value of 0 or more gets only the row count back and
            ' no list entries. The default of -1 fills the list.
            If pintAnzahlElementeOnly >= 0 Then
                pintAnzahlElementeOnly = oDataSet.Tables(0).Rows.Count
                Return
            End If

            ' Rows are appended; the caller's list is not cleared first.
            For Each oDataRow As DataRow In oDataSet.Tables(0).Rows
                ' A missing Datum becomes the fixed date 1.1.2000, and a missing Fälligkeit counts
                ' as 0 days, so Fällig then equals Datum.
                Dim datDatum As Date = If(IsDBNull(oDataRow("Datum")), New Date(2000, 1, 1), CDate(oDataRow("Datum")))
                Dim intFällig As Integer = If(IsDBNull(oDataRow("Fälligkeit")), 0, CInt(oDataRow("Fälligkeit")))
                Dim datFällig As Date = DateAdd(DateInterval.Day, intFällig, datDatum)
                ' Saldo is the per-booking amount or the invoice balance, depending on the branch,
                ' and is 0 when missing.
                Dim dblBetrag As Double = CDbl(If(IsDBNull(oDataRow("Saldo")), 0, oDataRow("Saldo")))
                Dim dblSkonto As Double = CDbl(If(IsDBNull(oDataRow("Skonto")), 0, oDataRow("Skonto")))
                ' Skonto is a percentage of Saldo, turned into an amount rounded to cents.
                ' Example: Saldo 1000 with Skonto 2 gives 20.00.
                Dim dblSkontoPrz As Double = Math.Round(dblBetrag / 100 * dblSkonto, 2)
                Dim intSkontoz As Integer = CInt(If(IsDBNull(oDataRow("Skontozeit")), 0, oDataRow("Skontozeit")))
                ' The discount deadline is Datum plus Skontozeit days, for example 1 March plus 14
                ' days is 15 March.
                Dim datSkT As Date = DateAdd(DateInterval.Day, intSkontoz, datDatum)

                ' die Data in die Grid-Spalten übergeben
                pOPInfos.Add(New OPInfo() With {
                    .Betrag = dblBetrag,
                    .RechnungsNr = If(IsDBNull(oDataRow("RechnungsNr")), "", oDataRow("RechnungsNr").ToString),
                    .Buchungsart = If(IsDBNull(oDataRow("Buchungsart")), "", oDataRow("Buchungsart").ToString),
                    .Datum = datDatum,
                    .Fällig = datFällig,
                    .Skonto = dblSkontoPrz,
                    .Skontofrist = datSkT,
                    .Status = 0
                })

            Next

        Catch ex As Exception
            ' If a conversion throws partway through, the OPInfos added so far stay in the
            ' caller's list.
            pstrErrorText = ex.Message
        End Try

    End Sub

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' lädt die Primärinformationen der Projekte aus der Datenbank
    ''' </summary>
    ''' <returns>Liste der Projekte und dessen Zusatzinformationen</returns>
    '''--------------------------------------------------------------------------------
    Public Shared Function GetDataProjekteKundeLieferantInteressent(pstrKundeNr As String, pstrFlagKundeLieferantInteressent As String,
                                       Optional ByRef pstrErrorText As String = "") As List(Of KundeProjekte)

        ' The result is built from the project pre-mask (Vormaske) rows.
        Dim Projekte As New List(Of KundeProjekte)
        Dim strSql As String = ""
        Dim dic = New Dictionary(Of String, Object)

        ' This method lists projects, either all of them or those of one address.
        Try
            strSql = "select PrjNr, PrjBezeichnung, PrjSuchbegriff, HNr, HName1, HStraße, HPLZ, HOrt from " +
                     AppSettings.DataAccess.GetTableName("Projek", "Vormaske")
            ' Without an address number, all projects are loaded with no Stichtag filter. A
            ' Nothing number also counts as empty here, because VB compares Nothing as "".
            If pstrKundeNr <> String.Empty Then
                strSql += " where HNr=@HNr"
                ' HNr stores the number with its type prefix, so the flag and the number are
                ' joined, for example "K" and "1234" give "K1234".
                dic.Add("HNr", pstrFlagKundeLieferantInteressent + pstrKundeNr)
                ' The Stichtag filter on PrjBDatum only applies when an address is given.
                If AppSettings.EinstellungenFirma.Stichtag.HasValue Then
                    strSql += " and PrjBDatum>=@PrjBDatum"
                    dic.Add("PrjBDatum", AppSettings.EinstellungenFirma.Stichtag)
                End If
            End If
            ' Projects are ordered by PrjNr.
            strSql += " order by PrjNr"

            Dim daten As DataSet = AppSettings.DataAccess.DBSelectDS("Projek", strSql, dic)
            ' Every DBNull column is mapped to "".
            For Each dr As DataRow In daten.Tables(0).Rows
                Projekte.Add(New KundeProjekte() With {
                    .PrjNr = If(IsDBNull(dr("PrjNr")), "", dr("PrjNr").ToString),
                    .PrjBezeichnung = If(IsDBNull(dr("PrjBezeichnung")), "", dr("PrjBezeichnung").ToString),
                    .PrjSuchbegriff = If(IsDBNull(dr("PrjSuchbegriff")), "", dr("PrjSuchbegriff").ToString),
                    .HNr = If(IsDBNull(dr("HNr")), "", dr("HNr").ToString),
                    .HName1 = If(IsDBNull(dr("HName1")), "", dr("HName1").ToString),
                    .HStraße = If(IsDBNull(dr("HStraße")), "", dr("HStraße").ToString),
                    .HPLZ = If(IsDBNull(dr("HPLZ")), "", dr("HPLZ").ToString),
                    .HOrt = If(IsDBNull(dr("HOrt")), "", dr("HOrt").ToString)
                })
            Next

            Return Projekte

        Catch ex As Exception
            pstrErrorText = ex.Message
            ' On error the method returns Nothing rather than an empty list.
            Return Nothing

        End Try

    End Function

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' lädt die Primärinformationen der Reparaturen aus der Datenbank
    ''' </summary>
    ''' <returns>Liste der Reparaturen und dessen Zusatzinformationen</returns>
    '''--------------------------------------------------------------------------------
    Public Shared Function GetDataReparaturKunde(pstrKundeNr As String, pstrFlagKundeLieferantInteressent As String,
                                                 Optional ByRef pstrErrorText As String = "") As List(Of KundeProjekte)

        ' Repairs reuse the KundeProjekte type, so the same UI list can show projects and repairs.
        Dim strSql As String = ""
        Dim dic As New Dictionary(Of String, Object)
        Dim Reparaturen As New List(Of KundeProjekte)

        Try
            ' This mirrors the project query on the repair table, but without a Stichtag filter.
            strSql = "select RepNr, RepBezeichnung, RepSuchbegriff, HNr, HName1, HStraße, HPLZ, HOrt from " +
                     AppSettings.DataAccess.GetTableName("Repara", "Vormaske")
            If pstrKundeNr <> String.Empty Then
                strSql += " where HNr=@HNr"
                ' As with projects, HNr is matched with the prefixed address number.
                dic.Add("HNr", pstrFlagKundeLieferantInteressent + pstrKundeNr)
            End If
            strSql += " order by RepNr"

            ' Rows come back ordered by RepNr.
            Dim daten As DataSet = AppSettings.DataAccess.DBSelectDS("Repara", strSql, dic)
            For Each dr As DataRow In daten.Tables(0).Rows
                ' Rep columns are mapped onto the Prj-named properties.
                Reparaturen.Add(New KundeProjekte() With {
                    .PrjNr = If(IsDBNull(dr("RepNr")), "", dr("RepNr").ToString),
                    .PrjBezeichnung = If(IsDBNull(dr("RepBezeichnung")), "", dr("RepBezeichnung").ToString),
                    .PrjSuchbegriff = If(IsDBNull(dr("RepSuchbegriff")), "", dr("RepSuchbegriff").ToString),
                    .HName1 = If(IsDBNull(dr("HName1")), "", dr("HName1").ToString),
                    .HNr = If(IsDBNull(dr("HNr")), "", dr("HNr").ToString),
                    .HStraße = If(IsDBNull(dr("HStraße")), "", dr("HStraße").ToString),
                    .HPLZ = If(IsDBNull(dr("HPLZ")), "", dr("HPLZ").ToString),
                    .HOrt = If(IsDBNull(dr("HOrt")), "", dr("HOrt").ToString)
               })
            Next

            Return Reparaturen

        Catch ex As Exception
            pstrErrorText = ex.Message
            ' Nothing is returned on error.
            Return Nothing

        End Try

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>
    ''' liest den Suchbegriff aus der Vormaske
    ''' </summary>
    ''' <returns>aktueller Suchbegriff</returns>
    '''--------------------------------------------------------------------------
    Public Shared Function GetDataSuchbegriffFromVormaske(ByVal pbolProjekt As Boolean, ByVal pstrPrjRepNr As String,
                                       Optional ByRef pstrErrorText As String = "") As String

        ' This method returns the current search term of one project or repair, or an empty
        ' string.
        Dim strSql As String = ""
        Dim dic As New Dictionary(Of String, Object)

        Try
            Dim daten As DataSet

            ' The flag chooses both the table and the column. The number is compared exactly as
            ' passed, without stripping a prefix.
            If pbolProjekt Then
                strSql = "select PrjSuchbegriff from " + AppSettings.DataAccess.GetTableName("Projek", "Vormaske") +
                    " where PrjNr=@PrjNr"
                dic.Add("PrjNr", pstrPrjRepNr)
                daten = AppSettings.DataAccess.DBSelectDS("Projek", strSql, dic)
            Else
                strSql = "select RepSuchbegriff from " + AppSettings.DataAccess.GetTableName("Repara", "Vormaske") +
                    " where RepNr=@RepNr"
                dic.Add("RepNr", pstrPrjRepNr)
                daten = AppSettings.DataAccess.DBSelectDS("Repara", strSql, dic)
            End If

            ' Only the first matching row is read. A missing row gives an empty string, and
            ' DBNull.ToString also gives an empty string.
            If daten.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = daten.Tables(0).Rows(0)
                If pbolProjekt Then
                    Return dr("PrjSuchbegriff").ToString
                Else
                    Return dr("RepSuchbegriff").ToString
                End If
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            ' A failure also returns an empty string, indistinguishable from "no search term"
            ' unless the caller checks the error text.
            pstrErrorText = ex.Message
            Return String.Empty

        End Try

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>
    ''' lädt die Tätigkeiten aus der Datenbank in die Tätigkeitenliste des angemeldeten Kunden/Lieferant
    ''' </summary>
    ''' <returns>Liste der Tätigkeiten (gefilterte Liste)</returns>
    '''--------------------------------------------------------------------------
    Public Shared Function GetDataTätigkeiten(ByVal pbolProjekt As Boolean, ByVal pbolReparatur As Boolean,
                                              ByVal plisKategorien As List(Of ArchivKategorie.EnumInterneKategorie),
                                              ByRef pTätigkeitenInfos As List(Of Tätigkeit), ByVal pstrPrjKundeNr As String,
                                                Optional ByVal pstrPrjRepNr As String = "",
                                                Optional ByRef pstrErrorText As String = "",
                                                Optional ByRef pintAnzahlElementeOnly As Integer = -1,
                                                Optional pstrKategorieBezeichnung As String = "") As Boolean

        ' The query is assembled step by step: address, Stichtag, title filter, project/repair
        ' scope.
        Dim strSql As String = ""
        Dim dic As New Dictionary(Of String, Object)

        Try
            Dim lisTitelFilter As New List(Of String)
            ' An explicit category label overrides the category list. With neither a label nor a
            ' list, no title filter is added.
            If Not String.IsNullOrEmpty(pstrKategorieBezeichnung) Then
                lisTitelFilter.Add(pstrKategorieBezeichnung)
            ElseIf Not IsNothing(plisKategorien) Then
                plisKategorien.ForEach(Sub(k)
                                           ' Each category can contribute several title prefixes,
                                           ' which is why AddRange is used.
                                           lisTitelFilter.AddRange(Tätigkeit.GetKategorieTitelPrefix(k))
                                       End Sub)
            End If

            ' The base filter is the address number and the currently selected address type from
            ' AppSettings.
            strSql = "select Titel, Mitarbeiter, Tätigkeit, DateiName, ProjektNr, RecordNr, ReparaturNr, Datum, DokuQuelle, KundenAdr, KundenArt, KundenNr from " + AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") + "  where (KundenNr=@KundenNr)"
            dic.Add("KundenNr", pstrPrjKundeNr)

            strSql += " and (KundenArt=@KundenArt)"
            dic.Add("KundenArt", AppSettings.KundeLieferantInteressent)

            Dim oDataSet As DataSet
            Dim intDataCount As Integer

            ' The company Stichtag limits activities to those dated on or after it.
            If AppSettings.EinstellungenFirma.Stichtag.HasValue Then
                strSql += " and (Datum>=@Datum)"
                dic.Add("Datum", AppSettings.EinstellungenFirma.Stichtag.Value)
            End If

            If lisTitelFilter.Count > 0 Then
                strSql += " and ("
                ' The title parameters are numbered Titel1, Titel2 and so on, and joined with OR
                ' inside one parenthesis.
                For i = 0 To lisTitelFilter.Count - 1
                    Dim strKatgTitelPar As String = "Titel" + (i + 1).ToString
                    If i > 0 Then
                        strSql += " or "
                    End If
                    ' A space is appended to Titel so that a prefix only matches whole words.
                    ' "Angebot" and "Angebot 12" match "Angebot %", but "Angebotsliste" does not.
                    strSql += "Titel + ' ' like @" + strKatgTitelPar
                    dic.Add(strKatgTitelPar, lisTitelFilter(i) + " %")
                Next
                strSql += ")"
            End If

            ' Scope: neither flag gives only activities without a project or repair. A single flag
            ' gives every activity of that kind, or the one given number. Both flags set add no
            ' project/repair restriction. Empty strings and NULL are treated alike.
            If Not pbolProjekt AndAlso Not pbolReparatur Then
                strSql += " and (ProjektNr IS NULL or ProjektNr = '') and (ReparaturNr IS NULL or ReparaturNr = '')"
            ElseIf pbolProjekt AndAlso Not pbolReparatur Then
                If String.IsNullOrEmpty(pstrPrjRepNr) Then
                    strSql += " and (ProjektNr IS NOT NULL and ProjektNr <> '') and (ReparaturNr IS NULL or ReparaturNr = '')"
                Else
                    ' The number is compared as stored in ProjektNr, so it is passed without a
                    ' prefix.
                    strSql += " and (ProjektNr=@ProjektNr)"
                    dic.Add("ProjektNr", pstrPrjRepNr)
                End If
            ElseIf Not pbolProjekt AndAlso pbolReparatur Then
                If String.IsNullOrEmpty(pstrPrjRepNr) Then
                    strSql += " and (ReparaturNr IS NOT NULL and ReparaturNr <> '') and (ProjektNr IS NULL or ProjektNr = '')"
                Else
                    strSql += " and (ReparaturNr=@ReparaturNr)"
                    dic.Add("ReparaturNr", pstrPrjRepNr)
                End If
            End If

            ' Activities are sorted oldest first by Datum.
            strSql += " order by Datum"
            oDataSet = AppSettings.DataAccess.DBSelectDS("Tat", strSql, dic)
            intDataCount = oDataSet.Tables(0).Rows.Count

            ' Count mode works as in GetDataOP: a value of 0 or more returns only the row count.
            If pintAnzahlElementeOnly >= 0 Then
                pintAnzahlElementeOnly = intDataCount
                Return True
            End If

            For Each oDataRow As DataRow In oDataSet.Tables(0).Rows

                ' The project number is read when pbolProjekt is set, otherwise the repair number.
                Dim strPrjRepNr = If(pbolProjekt,
                                     DataAccess.CStr(oDataRow("ProjektNr")),
                                     DataAccess.CStr(oDataRow("ReparaturNr")))
                ' The file is looked for in three places in turn: the stored path, the same path
                ' moved onto the DocumentsPath drive, and the computed preview file. If none
                ' exists, DateiName is left empty.
                Dim strDatei As String = If(IsDBNull(oDataRow("DateiName")), "", oDataRow("DateiName").ToString)
                If Not File.Exists(strDatei) Then
                    strDatei = PathHelper.ChangeDrive(strDatei, False, AppSettings.DocumentsPath)
                    If Not File.Exists(strDatei) Then
                        ' The preview path is built from the current address settings and this
                        ' row's RecordNr.
                        strDatei = GetFileNameFromMandantAndRecordNr(pbolProjekt, CLng(oDataRow("RecordNr")), strPrjRepNr)
                    End If
                End If
                If Not File.Exists(strDatei) Then
                    strDatei = String.Empty
                End If

                ' die Data in die Grid-Spalten übergeben
                pTätigkeitenInfos.Add(New Tätigkeit() With {
                    .Projekt = pbolProjekt,
                    .RecordNr = If(IsDBNull(oDataRow("RecordNr")), 0, CInt(oDataRow("RecordNr"))),
                    .Datum = If(IsDBNull(oDataRow("Datum")), New Date(2000, 1, 1), CDate(oDataRow("Datum"))),
                    .Mitarbeiter = If(IsDBNull(oDataRow("Mitarbeiter")), "", oDataRow("Mitarbeiter").ToString),
                    .Titel = If(IsDBNull(oDataRow("Titel")), "", oDataRow("Titel").ToString),
                    .Tätigkeit = If(IsDBNull(oDataRow("Tätigkeit")), "", oDataRow("Tätigkeit").ToString),
                    .PrjRepNr = strPrjRepNr,
                    .DateiName = strDatei,
                    .DokuQuelle = If(IsDBNull(oDataRow("DokuQuelle")), "", oDataRow("DokuQuelle").ToString),
                    .KundenAdr = If(IsDBNull(oDataRow("KundenAdr")), "", oDataRow("KundenAdr").ToString),
                    .KundenArt = If(IsDBNull(oDataRow("KundenArt")), "", oDataRow("KundenArt").ToString),
                    .KundenNr = If(IsDBNull(oDataRow("KundenNr")), "", oDataRow("KundenNr").ToString)
                })

            Next

            ' Rows are appended to the caller's list, and True means the query and the conversion
            ' completed.
            Return True

        Catch ex As Exception
            pstrErrorText = ex.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the reminder linked to an activity by its RecordNr. RecordNr 0 means an activity
    ''' that has not been saved yet, and Nothing is returned for it without any database access.
    ''' </summary>
    Public Shared Function GetDataTätigkeitenErinnerung(pintRecNrTaetigkeiten As Integer, ByRef prefstrErrorText As String) As Erinnerung
        prefstrErrorText = ""

        Try
            If pintRecNrTaetigkeiten = 0 Then
                Return Nothing
            End If

            Dim da As New ErinnerungRepository(AppSettings.DataAccess)
            Return da.GetByRecNrTaetigkeiten(pintRecNrTaetigkeiten, prefstrErrorText)

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>
    ''' ermittelt den Datenbanknamen "Repara" oder "Projek"
    ''' </summary>
    ''' <param name="pbolIstReparatur">true, wenn es sich um eine Reparatur handelt</param>
    ''' <returns>"Repara" oder "Projek"</returns>
    '''--------------------------------------------------------------------------
    Public Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String

        '--- Daten-Bank
        Dim strTitel As String = If(pbolIstReparatur, "Repara", "Projek")

        ' True gives "Repara", false gives "Projek", matching the logical database keys used
        ' elsewhere in this class.
        Return strTitel

    End Function

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' berechnet den Dateinamen der Vorschau-Datei aus Firmen-Nr. und Record-Nr.
    ''' </summary>
    ''' <returns>vollständiger Pfad der Vorschau-Datei</returns>
    '''----------------------------------------------------------------------------------------------------
    Public Shared Function GetFileNameFromMandantAndRecordNr(ByVal pbolProjekt As Boolean, ByVal plngRecordNr As Long, pstrPrjRepNr As String) As String
        ' The path is built purely from settings and is not checked for existence;
        ' GetDataTätigkeiten does that check.
        Try
            '--- FileName
            Dim strFullName As String = AppSettings.DocumentsPath
            ' The folder comes from the currently selected address type and number in AppSettings,
            ' not from the activity's own address. An unknown type adds no folder.
            Select Case AppSettings.KundeLieferantInteressent 'isCustomer, isArchi, isLieferant, isInteressent, isSonstig
                Case "K" : strFullName += "\Kunden\"
                Case "L" : strFullName += "\Lieferanten\"
                Case "I" : strFullName += "\Interessenten\"
                Case "A" : strFullName += "\Architekten\"
                Case "S" : strFullName += "\Sonstige\"
            End Select
            strFullName += AppSettings.KundeLieferantInteressentNr
            ' The number is appended as given below the Projekt or Reparatur folder.
            strFullName += If(pbolProjekt, "\Projekt\", "\Reparatur\")
            strFullName += pstrPrjRepNr
            strFullName += "\Preview\"
            ' The file name is the company number padded to three digits, "_" and the RecordNr.
            ' Example: FirmenNr 7 and RecordNr 4711 give "007_4711.LL" under
            ' "...\Kunden\1234\Projekt\0815\Preview\" for customer number "1234" and project
            ' "0815".
            strFullName += AppSettings.DataAccess.FirmenNr.ToString("000") + "_" + plngRecordNr.ToString + ".LL"

            Return strFullName

        Catch ex As Exception
            ' Errors are shown to the user directly instead of being returned as text.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty

        End Try

    End Function

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' liefert eine Kategorie-Nummer im Format "I05" oder "E17" als nächste noch nicht verwendete Kategorie-Nummer
    ''' </summary>
    ''' <param name="plisKategorien">Ausgangsliste, in die die neue Nr. passt (wird nicht verändert)</param>
    ''' <param name="penuKategorieArt">intern/eigene/beides</param>
    ''' <returns>Kategorie-Nummer "I05" oder "E17", z.Zt. noch nicht in plisKategorien vorhanden</returns>
    Public Shared Function GetNextKategorieNr(ByVal plisKategorien As List(Of ArchivKategorie), ByVal penuKategorieArt As ArchivKategorie.EnumKategorieArt) As String
        ' The list passed in is only read, never changed.
        Try
            Dim maxI As Integer
            Dim strNr As String

            ' A Nothing list is treated as empty, which gives number 0 ("I00" or "E00").
            If plisKategorien Is Nothing Then
                plisKategorien = New List(Of ArchivKategorie)
            End If

            With plisKategorien
                'get all used numbers
                Dim vec = .Where(Function(k) Integer.TryParse(Mid(k.KategorieNr, 2), Nothing)) _
                    .Select(Function(k) CInt(Mid(k.KategorieNr, 2))) _
                    .OrderBy(Function(i) i).ToList
                maxI = 0
                ' In the sorted list, the first index i whose value is greater than i is a free
                ' number. For example [0,1,3] stops at i=2 and returns 2, and [1,2] stops at i=0
                ' and returns 0. Duplicates such as [0,0,1] run through to the end without a gap.
                For i = 0 To vec.Count - 1
                    maxI = i
                    If vec(i) > maxI Then
                        Exit For
                    End If
                Next

                ' If the loop ended on the highest value, there was no gap, so the next number is
                ' one past the maximum. [0,1,2] gives 3, [0] gives 1, and [0,0,1] ends at 2, which
                ' is unused.
                If vec.Count > 0 AndAlso maxI = vec(vec.Count - 1) Then
                    maxI = vec(vec.Count - 1) + 1
                End If
                ' maxI = now the next free number for internal and own archivKategorien

            End With

            ' Only Intern gives "I"; every other kind gives "E". The "00" format pads to two
            ' digits, and numbers from 100 upward produce three.
            strNr = If(penuKategorieArt = ArchivKategorie.EnumKategorieArt.Intern, "I", "E") + maxI.ToString("00")

            Return strNr

        Catch ex As Exception
            ' Errors show a message box and return an empty string.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' berechnet den Suchpfad nach dem Lauf auf dem Server:
    ''' entweder <Documents>/Kunden/K012345/Projekt/012345 (antecedent: K/L/I/A/S)
    ''' oder <Documents>/Kunden/K012345/Projekt/012345/Angebot (für entsprechende antecedent)
    ''' </summary>
    ''' <param name="pstrAdressNr">KSLIA012345</param>
    ''' <param name="pstrProjektNr">P/R012345</param>
    ''' <param name="penuKategorie">z.B. Rechnung</param>
    ''' <returns>Suchpfad z.B. ..K012345/Projekt/012345/Angebot</returns>
    Public Shared Function GetSearchPath(pstrAdressNr As String, pstrProjektNr As String,
                                         penuKategorie As ArchivKategorie.EnumInterneKategorie) As String
        ' This method has no Try, so database errors and the exception below reach the caller.
        Dim strPath = AppSettings.DocumentsPath

        ' Client
        Select Case Left(pstrAdressNr, 1)
            ' The type prefix is dropped from the folder name. Example: "K012345" with "P0815" and
            ' Keine gives "<DocumentsPath>\Kunden\012345\Projekt\0815".
            Case "K" : strPath += "\Kunden\" + Mid(pstrAdressNr, 2)
            Case "I" : strPath += "\Interessenten\" + Mid(pstrAdressNr, 2)
            Case "L" : strPath += "\Lieferanten\" + Mid(pstrAdressNr, 2)
            Case "S" : strPath += "\Sonstige\" + Mid(pstrAdressNr, 2)
            Case "A" : strPath += "\Architekten\" + Mid(pstrAdressNr, 2)
        End Select

        ' Projekt
        Select Case Left(pstrProjektNr, 1)
            ' Only P and R add a folder level; any other project prefix leaves the path at the
            ' address folder.
            Case "P"
                strPath += "\Projekt\" + Mid(pstrProjektNr, 2)
            Case "R"
                strPath += "\Reparatur\" + Mid(pstrProjektNr, 2)
        End Select

        ' Unterkategorie
        If penuKategorie <> ArchivKategorie.EnumInterneKategorie.Keine Then
            ' The internal categories are loaded from the database on every call, and the first
            ' one whose InterneKategorie matches adds its Dateiordner. A database error yields an
            ' empty list here and then leads to the not-found exception.
            Dim Kategorie As ArchivKategorie = GetArchivKategorien(ArchivKategorie.EnumKategorieArt.Intern) _
                        .FirstOrDefault(Function(k) k.InterneKategorie = penuKategorie)
            If IsNothing(Kategorie) Then
                ' The message shows the enum's integer in KategorieNr form, for example 5 gives
                ' "I05".
                Throw New Exception("interene Kategorie " + penuKategorie.ToString + " (I" + CInt(penuKategorie).ToString("00") + ") nicht gefunden!")
            End If
            strPath += "\" + Kategorie.Dateiordner
        End If

        Return strPath
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Lese Archiv-Einstellungen aus eigener Datei (Nicht aus WinGeschäft.DB!!)
    ''' </summary>
    '----------------------------------------------------------------------------------------------------
    Public Shared Function GetXArchivEinstellungen(ByRef prefstrErrMsg As String) As XArchivEinstellungen
        ' This method returns the archive settings row, creating it with defaults on first use.
        prefstrErrMsg = ""

        Try
            Dim dbr As New XArchivEinstellungenRepository(AppSettings.DataAccess)
            ' The settings are a single row under key 0. A repository error returns Nothing with
            ' the text set.
            Dim Einst As XArchivEinstellungen = dbr.Get(0, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return Nothing
            End If

            ' On the first call no row exists yet, so defaults are created, taken over from an
            ' older configuration file if one exists, and then saved so that later calls find the
            ' row.
            If IsNothing(Einst) Then
                Einst = New XArchivEinstellungen
                Einst.Stichtag = #1/1/2015#

                'Altbestand Migrieren
                Dim strExePath As String = AppSettings.VelvelorPfadServer + "\..\WinArchiv\WinArchiv.exe"
                If File.Exists(strExePath + ".config") Then
                    With Einst
                        Dim datStichtag As Date
                        ' A Stichtag setting that is missing or not parsable keeps the fixed
                        ' default. TryParse uses the current culture.
                        If Date.TryParse(AppConfigHelper.GetAppSetting("Stichtag", strExePath), datStichtag) Then
                            .Stichtag = datStichtag
                        End If
                    End With

                End If

                ' _Einstellungen in DB speichern
                dbr.Update(Einst, 0, prefstrErrMsg)
                ' The new row is written under key 0; if saving fails, Nothing is returned even
                ' though the defaults were built.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
            End If

            Return Einst

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' sichert die Liste der Archiv-Kategorien in der DB
    ''' </summary>
    ''' <param name="pKategorien">Kategorienliste</param>
    ''' <returns>gespeichert oder nicht</returns>
    '''--------------------------------------------------------------------------------
    Public Shared Function SetArchivKategorien(ByVal pKategorien As List(Of ArchivKategorie), ByVal penuKategorieArt As ArchivKategorie.EnumKategorieArt) As Boolean

        Try
            Dim strSql As String
            ' The categories are replaced by delete-then-insert: all rows of the selected kinds
            ' are deleted first (with the same WHERE building as GetArchivKategorien), then the
            ' matching items of the list are inserted. No transaction is used, so a failed insert
            ' leaves that category missing.
            strSql = "DELETE FROM " & AppSettings.DataAccess.GetTableName("Velvelor", "ArchivKategorien")
            If penuKategorieArt <> ArchivKategorie.EnumKategorieArt.Alle Then
                If penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Eigene) Then
                    strSql += " " + If(strSql.Contains("WHERE") = False, "WHERE", "OR")
                    strSql += " KategorieNr LIKE 'E%'" ' offset 1 means E01, E02, usw.
                End If

                If penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Intern) Then
                    strSql += " " + If(strSql.Contains("WHERE") = False, "WHERE", "OR")
                    strSql += " KategorieNr LIKE 'I%'" ' offset 0 means I00, or Angebot, Besprechung, Rechnung, usw.
                End If
            End If

            ' If the delete throws, the outer catch runs and nothing is inserted.
            AppSettings.DataAccess.DBNonQuery("Velvelor", strSql, Nothing)

            Dim bolAlleGespeichert As Boolean = True
            For Each Kategorie As ArchivKategorie In pKategorien

                ' Items of a kind that was not selected are skipped, so the caller can pass the
                ' full list and rewrite only the internal or only the own categories. Alle inserts
                ' every item.
                If penuKategorieArt <> ArchivKategorie.EnumKategorieArt.Alle _
                    AndAlso Not ((penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Eigene) And Kategorie.KategorieArt = ArchivKategorie.EnumKategorieArt.Eigene) Or
                                (penuKategorieArt.HasFlag(ArchivKategorie.EnumKategorieArt.Intern) And Kategorie.KategorieArt = ArchivKategorie.EnumKategorieArt.Intern)) Then

                    Continue For
                End If

                ' An icon path longer than 150 characters is reported to the user and cleared on
                ' the caller's own object, so the category is saved without an icon.
                If Kategorie.IconPath.Length > 150 Then
                    MessageBox.Show("Die max. Länge (150 Zeichen) des Dateipfades: " & vbCrLf &
                                    Kategorie.IconPath & " wurde überschritten.", "Prüfe Dateipfad...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Kategorie.IconPath = String.Empty
                End If

                ' A new parameter dictionary per item keeps the insert's parameter names unique.
                Dim dic As New Dictionary(Of String, Object)

                strSql = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Velvelor", "ArchivKategorien") &
                         " (Bezeichnung, IconPath, Reihenfolge, Typ, KategorieNr, Ausblenden, Dateiordner, SortierungBarcodeDrucken)" &
                            " VALUES (@Bezeichnung, @IconPath, @Reihenfolge, @Typ, @KategorieNr, @Ausblenden, @Dateiordner, @SortierungBarcodeDrucken)"
                dic.Add("Bezeichnung", Kategorie.Bezeichnung)
                dic.Add("IconPath", Kategorie.IconPath)
                dic.Add("Reihenfolge", Kategorie.Reihenfolge)
                dic.Add("Typ", Kategorie.Typ)
                dic.Add("KategorieNr", Kategorie.KategorieNr)
                dic.Add("Ausblenden", Kategorie.Ausblenden)
                dic.Add("Dateiordner", Kategorie.Dateiordner)
                dic.Add("SortierungBarcodeDrucken", Kategorie.SortierungBarcodeDrucken)

                Try
                    AppSettings.DataAccess.DBNonQuery("Velvelor", strSql, dic)
                Catch ex As Exception
                    ' A failing insert shows a message. The loop continues, and the method
                    ' returns False.
                    MessageBox.Show(ex.Message.ToString, "SetArchivKategorien", MessageBoxButton.OK, MessageBoxImage.Information)
                    bolAlleGespeichert = False
                End Try

            Next
            ' True only if every attempted insert succeeded.
            Return bolAlleGespeichert

        Catch ex As Exception
            ' Outer failures, such as a failed delete or a Nothing list, show a message box and
            ' return False.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' speichert eine Kontaktaufnahme
    ''' </summary>
    ''' <param name="pAnruf">zu speichernde Daten</param>
    ''' <param name="pdatWiedervorlage">WiedervorlageDatum</param>
    ''' <param name="prefstrErrorText">Fehlermitteilung</param>
    Public Shared Sub SetDataAnrufliste(pAnruf As Anrufliste, pdatWiedervorlage As Date?, ByRef prefstrErrorText As String)

        ' This method saves a call and then its reminder.
        prefstrErrorText = ""

        Try
            Dim da As New AnruflisteRepository(AppSettings.DataAccess)

            ' The user number is looked up by name on every save. An unknown user or a failed
            ' lookup stores 0.
            pAnruf.BenutzerNummer = GetDataBenutzerNummer(pAnruf.Benutzer)

            ' RecordNr 0 marks a new call, which is inserted; any other value updates the existing
            ' call.
            If pAnruf.RecordNr = 0 Then
                da.Insert(pAnruf, prefstrErrorText)
            Else
                da.Update(pAnruf, prefstrErrorText)
            End If
            ' A failed save stops here, so no reminder is written for it.
            If Not String.IsNullOrEmpty(prefstrErrorText) Then
                Return
            End If

            ' SetDataAnruflisteErinnerung rejects RecordNr 0, so after an insert it depends on
            ' pAnruf.RecordNr having been set by the repository. The call and its reminder are
            ' saved without a common transaction.
            SetDataAnruflisteErinnerung(pAnruf, pdatWiedervorlage, prefstrErrorText)

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' speichert/ergänzt Wiedervorlagedaten, die an einer Kontaktaufnahme hängen
    ''' </summary>
    ''' <param name="pAnruf">zu speichernde Daten</param>
    ''' <param name="pdatWiedervorlage">WiedervorlageDatum, NULL => löscht nur bestehenden Eintrag</param>
    ''' <param name="prefstrErrorText">Fehlermitteilung</param>
    Public Shared Sub SetDataAnruflisteErinnerung(pAnruf As Anrufliste, pdatWiedervorlage As Date?, ByRef prefstrErrorText As String)
        ' This method creates, updates or deletes the reminder of a call, depending on whether one
        ' exists and whether a date is given.
        prefstrErrorText = ""

        Try
            ' The call must already be saved before its reminder can be stored.
            If pAnruf.RecordNr = 0 Then
                Throw New ArgumentException("pAnruf.RecordNr == 0", "pAnruf.RecordNr")
            End If

            Dim da As ErinnerungRepository = New ErinnerungRepository(AppSettings.DataAccess)
            ' The existing reminder is found through the call's GUID, not its RecordNr.
            Dim _Erinnerung As Erinnerung = da.GetByAnruflisteGUID(pAnruf.AnruflisteGUID, prefstrErrorText)
            If Not String.IsNullOrEmpty(prefstrErrorText) Then
                Return
            End If

            ' The user name is turned around at its last space: "A B C" becomes "C, A B". A name
            ' without a space stays unchanged, and Nothing stays Nothing.
            Dim strMitarbeiterKuerzel As String = pAnruf.Benutzer
            If Not IsNothing(strMitarbeiterKuerzel) Then
                Dim index = strMitarbeiterKuerzel.LastIndexOf(" ")
                If index >= 0 Then
                    strMitarbeiterKuerzel = strMitarbeiterKuerzel.Substring(index + 1) + ", " + strMitarbeiterKuerzel.Substring(0, index)
                End If
            End If

            ' Four cases: no reminder with a date inserts one; no reminder without a date does
            ' nothing; an existing reminder with a date updates its date and Mitarbeiter; an
            ' existing reminder without a date is deleted by TatNr.
            If IsNothing(_Erinnerung) Then
                If pdatWiedervorlage.HasValue Then
                    _Erinnerung = New Erinnerung With {
                        .Datum = pdatWiedervorlage,
                        .Mitarbeiter = strMitarbeiterKuerzel,
                        .ProjektNr = If(Not String.IsNullOrEmpty(pAnruf.ReparaturNr), pAnruf.ReparaturNr, pAnruf.ProjektNr),
                        .Reparatur = Not String.IsNullOrEmpty(pAnruf.ReparaturNr),
                        .AnruflisteGUID = pAnruf.AnruflisteGUID,
                        .ErinnerungsartEnum = EnumErinnerungsart.Archiv
                    }
                    da.Insert(_Erinnerung, prefstrErrorText)
                End If
            Else
                If pdatWiedervorlage.HasValue Then
                    ' An update changes only the date and the Mitarbeiter; the project link stays
                    ' as it was first stored.
                    _Erinnerung.Datum = pdatWiedervorlage
                    _Erinnerung.Mitarbeiter = strMitarbeiterKuerzel
                    da.Update(_Erinnerung, prefstrErrorText)
                Else
                    da.Delete(_Erinnerung.TatNr, prefstrErrorText)
                End If
            End If

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    '''------------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' speichert 1 Bild in der Datenbank anhand pstrPrjRepNr oder pstrKundenNr
    ''' </summary>
    ''' <returns>true = gespeichert</returns>
    '''------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function SetDataBilder(pstrPrjRepNr As String, pstrKundenNr As String,
                                         pstrDateiName As String, pstrNotizen As String,
                                         Optional ByRef pstrErrorText As String = "") As Boolean
        ' This method stores one picture: it decides between insert and update with a lookup
        ' first.
        Try
            Dim strDbName As String = String.Empty
            Dim strNrSpalte As String = String.Empty
            Dim strNrInhalt As String = String.Empty
            Dim strSql As String
            Dim dic As Dictionary(Of String, Object)
            Dim bolDateiNichtVorhanden As Boolean

            ' Routing works as in GetDataBilder: the project/repair number wins, otherwise the
            ' address number is used, and if both are empty the method throws.
            Select Case True

                Case Not String.IsNullOrEmpty(pstrPrjRepNr)
                    Select Case Left(pstrPrjRepNr, 1)
                        Case "P" : strDbName = "Projek" : strNrSpalte = "PrjNr"
                        Case "R" : strDbName = "Repara" : strNrSpalte = "RepNr"
                    End Select
                    strNrInhalt = Mid(pstrPrjRepNr, 2)

                Case Not String.IsNullOrEmpty(pstrKundenNr)
                    Select Case Left(pstrKundenNr, 1)
                        Case "K" : strDbName = "SKunde"
                        Case "L" : strDbName = "SLiefe"
                        Case "A" : strDbName = "SArchi"
                        Case "I" : strDbName = "SInter"
                        Case "S" : strDbName = "SAdres"
                    End Select
                    strNrSpalte = "Kundennr"
                    strNrInhalt = Mid(pstrKundenNr, 2)

                Case Else
                    Throw New ArgumentException("pstrPrjRepNr == NULL && pstrKundenNr == NULL")

            End Select

            ' The picture is looked up by number and exact Dateiname to choose between insert and
            ' update. The check and the write are two separate statements.
            strSql = String.Format("select * from {0} where {1}=@{1} and Dateiname=@Dateiname",
                                   AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                   strNrSpalte)
            dic = New Dictionary(Of String, Object)
            dic.Add(strNrSpalte, strNrInhalt)
            dic.Add("Dateiname", pstrDateiName) ' WinGeschäft Server Dateiname

            ' true (speichern): wenn Datei noch nicht vorhanden
            bolDateiNichtVorhanden = AppSettings.DataAccess.DBSelectDS(strDbName, strSql, dic).Tables(0).Rows.Count = 0
            ' The dictionary is reused, so it is cleared before the parameters of the second
            ' statement are added.
            dic.Clear()

            Select Case True

                Case Not String.IsNullOrEmpty(pstrPrjRepNr)
                    If bolDateiNichtVorhanden Then
                        strSql = String.Format("insert into {0} ({1}, Dateiname, Notizen, Datum) values (@{1}, @Dateiname, @Notizen, @Datum)",
                                               AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                               strNrSpalte)
                        dic.Add(strNrSpalte, strNrInhalt)
                        dic.Add("Dateiname", pstrDateiName)
                        dic.Add("Notizen", pstrNotizen)
                        ' Datum is passed as text in day.month.year form, not as a Date value.
                        dic.Add("Datum", Date.Today.Date.ToString("dd.MM.yyyy"))

                    Else
                        ' An update changes only Notizen and Datum.
                        strSql = String.Format("update {0} set Notizen=@Notizen, Datum=@Datum WHERE {1}=@{1} and Dateiname=@Dateiname",
                                               AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                               strNrSpalte)
                        dic.Add("Notizen", pstrNotizen)
                        dic.Add("Datum", Date.Today.Date.ToString("dd.MM.yyyy"))
                        dic.Add(strNrSpalte, strNrInhalt)
                        dic.Add("Dateiname", pstrDateiName)
                    End If

                Case Not String.IsNullOrEmpty(pstrKundenNr)
                    If bolDateiNichtVorhanden Then
                        ' Address picture rows also get BaustellenNr and AnsprechNr, both set to 0
                        ' on insert. An update leaves them unchanged.
                        strSql = String.Format("insert into {0} ({1}, BaustellenNr, AnsprechNr, Dateiname, Notizen, Datum) values (@{1}, @BaustellenNr, @AnsprechNr, @Dateiname, @Notizen, @Datum)",
                                               AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                               strNrSpalte)
                        dic.Add(strNrSpalte, strNrInhalt)
                        dic.Add("BaustellenNr", 0)
                        dic.Add("AnsprechNr", 0)
                        dic.Add("Dateiname", pstrDateiName)
                        dic.Add("Notizen", pstrNotizen)
                        dic.Add("Datum", Date.Today.Date.ToString("dd.MM.yyyy"))

                    Else
                        strSql = String.Format("update {0} set Notizen=@Notizen, Datum=@Datum WHERE {1}=@{1} and Dateiname=@Dateiname",
                                               AppSettings.DataAccess.GetTableName(strDbName, "Bilder"),
                                               strNrSpalte)
                        dic.Add("Notizen", pstrNotizen)
                        dic.Add("Datum", Date.Today.Date.ToString("dd.MM.yyyy"))
                        dic.Add(strNrSpalte, strNrInhalt)
                        dic.Add("Dateiname", pstrDateiName)
                    End If

            End Select

            ' One write runs against the database of the chosen table.
            AppSettings.DataAccess.DBNonQuery(strDbName, strSql, dic)

            ' True means the write completed.
            Return True

        Catch ex As Exception
            pstrErrorText = ex.Message
            Return False

        End Try

    End Function

    '''----------------------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' speichert die gelistete Tätigkeiten zu PrjNr in die Datenbank
    ''' bei bestehender Tätigkeit wird diese geupdatet, ansonsten neu in die DB eingefügt
    ''' </summary>
    ''' <param name="pTätigkeit">zu speichernde Tätigkeit</param>
    ''' <param name="pdatWiedervorlage">WiedervorlageDatum</param>
    ''' <param name="prefstrErrorText">Fehlertext</param>
    '''----------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Sub SetDataTätigkeiten(pTätigkeit As Tätigkeit, pdatWiedervorlage As Date?, ByRef prefstrErrorText As String)
        ' This method saves an activity and then its reminder.
        prefstrErrorText = ""

        Try
            Dim strSql As String
            Dim dic As New Dictionary(Of String, Object)

            ' RecordNr 0 marks a new activity, which is inserted; otherwise the existing row is
            ' updated.
            If pTätigkeit.RecordNr = 0 Then
                'map suchwörter in vormaske daten, damit suchwörter in archiv aktualisiert sind
                Dim strProjektSuchbegriff = ""
                If Not String.IsNullOrEmpty(pTätigkeit.PrjRepNr) Then
                    ' The number is passed as stored on the activity, together with its Projekt
                    ' flag to choose the table.
                    strProjektSuchbegriff = ProjektData.GetDataSuchbegriffFromVormaske(pTätigkeit.Projekt, pTätigkeit.PrjRepNr)
                End If

                'SQL-Insert des neuen Datensatzes in die DB
                strSql = "insert into " + AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") + " (KundenNr, KundenArt, KundenAdr, Datum, Uhrzeit, Titel, Tätigkeit, ProjektNr, ProjektSuchwort, ReparaturNr, ReparaturSuchwort, Mitarbeiter) values (@KundenNr, @KundenArt, @KundenAdr, @Datum, @Uhrzeit, @Titel, @Tätigkeit, @ProjektNr, @ProjektSuchwort, @ReparaturNr, @ReparaturSuchwort, @Mitarbeiter)"

                dic.Add("KundenNr", pTätigkeit.KundenNr)
                dic.Add("KundenArt", pTätigkeit.KundenArt)
                dic.Add("KundenAdr", pTätigkeit.KundenAdr)
                ' Datum is stored date-only, while Uhrzeit receives the current timestamp, both on
                ' insert and on update.
                dic.Add("Datum", pTätigkeit.Datum.Date)
                dic.Add("Uhrzeit", Date.Now)
                dic.Add("Titel", pTätigkeit.Titel)
                dic.Add("Tätigkeit", pTätigkeit.Tätigkeit)
                ' Exactly one of ProjektNr and ReparaturNr is filled, chosen by the Projekt flag.
                ' The unused one gets an empty string, which the filters in GetDataTätigkeiten
                ' treat the same as NULL.
                If String.IsNullOrEmpty(pTätigkeit.PrjRepNr) Then
                    dic.Add("ProjektNr", String.Empty)
                    dic.Add("ProjektSuchwort", String.Empty)
                    dic.Add("ReparaturNr", String.Empty)
                    dic.Add("ReparaturSuchwort", String.Empty)
                Else
                    If pTätigkeit.Projekt Then
                        dic.Add("ProjektNr", pTätigkeit.PrjRepNr)
                        dic.Add("ProjektSuchwort", strProjektSuchbegriff)
                        dic.Add("ReparaturNr", String.Empty)
                        dic.Add("ReparaturSuchwort", String.Empty)
                    Else
                        dic.Add("ProjektNr", String.Empty)
                        dic.Add("ProjektSuchwort", String.Empty)
                        dic.Add("ReparaturNr", pTätigkeit.PrjRepNr)
                        dic.Add("ReparaturSuchwort", strProjektSuchbegriff)
                    End If
                End If

                ' Mitarbeiter is stored as given, unlike the reordered name written into the
                ' reminder.
                dic.Add("Mitarbeiter", pTätigkeit.Mitarbeiter)

                ' The new record number is read back as the identity of this insert and written
                ' into pTätigkeit: SQL Server returns it in the same batch, JET on its shared
                ' connection, so another user's insert cannot be taken for it.
                If AppSettings.DataAccess.DBType = DataAccess.EnumDBType.SQL Then
                    ' RecordNr must be set before the reminder step below, which rejects 0.
                    pTätigkeit.RecordNr = DataAccess.CInt(AppSettings.DataAccess.DBScalar("Tat", strSql & "; select scope_identity()", dic))
                Else
                    AppSettings.DataAccess.DBNonQuery("Tat", strSql, dic)
                    pTätigkeit.RecordNr = DataAccess.CInt(AppSettings.DataAccess.DBScalar("Tat", "select @@identity"))
                End If

            Else
                'SQL-Update des aktuellen Datensatzes
                strSql = "update " + AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") + " set KundenNr=@KundenNr, KundenArt=@KundenArt, KundenAdr=@KundenAdr, Datum=@Datum, Uhrzeit=@Uhrzeit, Titel=@Titel, Tätigkeit=@Tätigkeit, Mitarbeiter=@Mitarbeiter where RecordNr=@RecordNr"
                dic.Add("KundenNr", pTätigkeit.KundenNr)
                dic.Add("KundenArt", pTätigkeit.KundenArt)
                dic.Add("KundenAdr", pTätigkeit.KundenAdr)
                dic.Add("Datum", pTätigkeit.Datum.Date)
                dic.Add("Uhrzeit", Date.Now)
                dic.Add("Titel", pTätigkeit.Titel)
                dic.Add("Tätigkeit", pTätigkeit.Tätigkeit)
                dic.Add("Mitarbeiter", pTätigkeit.Mitarbeiter)
                dic.Add("RecordNr", pTätigkeit.RecordNr)
                AppSettings.DataAccess.DBNonQuery("Tat", strSql, dic)

            End If

            ' The reminder is written after both the insert and the update path, with no common
            ' transaction.
            SetDataTätigkeitenErinnerung(pTätigkeit, pdatWiedervorlage, prefstrErrorText)

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Works like SetDataAnruflisteErinnerung, but finds and links the reminder through the
    ''' activity's RecordNr (RecNrTaetigkeiten) instead of a GUID. The activity must already be
    ''' saved.
    ''' </summary>
    Public Shared Sub SetDataTätigkeitenErinnerung(pTätigkeit As Tätigkeit, pdatWiedervorlage As Date?,
                                                   ByRef prefstrErrorText As String)
        prefstrErrorText = ""
        Try
            If pTätigkeit.RecordNr = 0 Then
                Throw New ArgumentException("pTätigkeit.RecordNr == 0", "pTätigkeit.RecordNr")
            End If

            Dim da As ErinnerungRepository = New ErinnerungRepository(AppSettings.DataAccess)
            ' A lookup error ends the method with the text set, and nothing is written.
            Dim _Erinnerung As Erinnerung = da.GetByRecNrTaetigkeiten(pTätigkeit.RecordNr, prefstrErrorText)
            If Not String.IsNullOrEmpty(prefstrErrorText) Then
                Return
            End If

            ' The name is reordered at its last space in the same way as for calls.
            Dim strMitarbeiterKuerzel As String = pTätigkeit.Mitarbeiter
            If Not IsNothing(strMitarbeiterKuerzel) Then
                Dim index = strMitarbeiterKuerzel.LastIndexOf(" ")
                If index >= 0 Then
                    strMitarbeiterKuerzel = strMitarbeiterKuerzel.Substring(index + 1) + ", " + strMitarbeiterKuerzel.Substring(0, index)
                End If
            End If

            ' The same four insert, update, delete and no-op cases apply as for calls.
            If IsNothing(_Erinnerung) Then
                If pdatWiedervorlage.HasValue Then
                    _Erinnerung = New Erinnerung With {
                                        .Datum = pdatWiedervorlage,
                                        .Mitarbeiter = strMitarbeiterKuerzel,
                                        .ProjektNr = pTätigkeit.PrjRepNr,
                                        .Reparatur = Not pTätigkeit.Projekt And Not String.IsNullOrEmpty(pTätigkeit.PrjRepNr),
                                        .RecNrTaetigkeiten = pTätigkeit.RecordNr,
                                        .ErinnerungsartEnum = EnumErinnerungsart.Archiv
                                    }
                    da.Insert(_Erinnerung, prefstrErrorText)
                End If
            Else
                If pdatWiedervorlage.HasValue Then
                    ' Updating changes only the date and the Mitarbeiter.
                    _Erinnerung.Datum = pdatWiedervorlage
                    _Erinnerung.Mitarbeiter = strMitarbeiterKuerzel
                    da.Update(_Erinnerung, prefstrErrorText)
                Else
                    da.Delete(_Erinnerung.TatNr, prefstrErrorText)
                End If
            End If

        Catch ex As Exception
            prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    '''----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Ändere die Archiv-Einstellungen
    ''' </summary>
    '''----------------------------------------------------------------------------------------------------
    Public Shared Sub UpdateXArchivEinstellungen(pEinst As XArchivEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)
        ' This method saves the archive settings, optionally through a property filter.
        prefstrErrMsg = ""

        Try
            Dim da As XArchivEinstellungenRepository = New XArchivEinstellungenRepository(AppSettings.DataAccess)

            ' The property names are added to the repository's PropertiesFilter before the update;
            ' Nothing adds none.
            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(strProp)
                                           da.PropertiesFilter.Add(strProp)
                                       End Sub)
            End If

            ' Key 0 is the same single settings row that GetXArchivEinstellungen reads and
            ' creates.
            da.Update(pEinst, 0, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

End Class
End Namespace
