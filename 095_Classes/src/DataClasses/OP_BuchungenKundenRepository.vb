' Maps OP_BuchungenKunden entities to and from the BuchungenKunden table of the "OP" database
' through an injected DataAccess object. The select, insert and update SQL texts are built once
' from the shared DBColumns list and cached, and CreateEntityFromDataReader and
' CreateParamsDictFromEntity read and fill the same names, so the column list and both mappers
' must change together. Every public method catches exceptions and reports them through a ByRef
' message string, which is set to empty at the start of each call, instead of throwing.
Namespace DataClasses
Public Class OP_BuchungenKundenRepository

    Private _DA As Common.VB.Classes.DataAccess

    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property


    ''' <summary>
    ''' Column order here fixes the order in the generated insert, select and update texts; the list
    ''' is built on first access and shared by all instances, so callers must not modify it.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns As System.Collections.Generic.List(Of String)
        Get
            Static _DBColumns As System.Collections.Generic.List(Of String) = Nothing
            If IsNothing(_DBColumns) Then
                _DBColumns = New System.Collections.Generic.List(Of String)(New String() {"BuchungsNr", "ProjektNr", "KundenNr", "KundenName", "KundenStraße", "KundenNKZ", "KundenPLZ", "KundenOrt", "RechnungsNr", "Betrag", "MWST", "Datum", "Fälligkeit", "SkontoZeit", "Skonto", "Mahnstufe", "Mahndatum", "Buchungsart", "Bank", "BuchungsNrBezug", "Ausbuchen", "GrundAusgebucht", "RechnungsKZ", "Paletten", "MandatID", "MandatDatum"})
            End If
            Return _DBColumns
        End Get
    End Property

    Public Shared ReadOnly Property DBName As String
        Get
            Return "OP"
        End Get
    End Property

    ''' <summary>
    ''' Built on first use and then reused; because the property is not Shared, the static local is
    ''' kept per repository instance, so each instance uses the table name its own DA returned.
    ''' </summary>
    Private ReadOnly Property SQLInsertString As String
        Get
            Static _SQLInsertString As String = ""
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim str = New System.Text.StringBuilder

                Dim lstColumns = New System.Collections.Generic.List(Of String)
                lstColumns.AddRange(DBColumns)

                Dim lstParamNames = New System.Collections.Generic.List(Of String)
                ' Parameter names replace spaces and hyphens with underscores; no current column
                ' contains either, so each name equals its column, for example @BuchungsNr, which
                ' matches the keys of CreateParamsDictFromEntity.
                lstColumns.ForEach(Sub(col) lstParamNames.Add(col.Replace(" ", "_").Replace("-", "_")))

                str.Append("insert into " + DA.GetTableName(DBName, TableName))
                str.Append(" ([" + String.Join("], [", lstColumns) + "])")
                str.Append(" values (@" + String.Join(", @", lstParamNames) + ")")

                _SQLInsertString = str.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Every column is aliased with TableAlias as prefix, so BuchungsNr comes back as
    ''' OPBuchunBuchungsNr, the name CreateEntityFromDataReader expects; a filter added after this
    ''' text must qualify columns with the same alias.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            Static _SQLSelectString As String = ""
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim str = New System.Text.StringBuilder

                str.Append("select ")
                DBColumns.ForEach(Sub(strCol) str.Append(TableAlias + ".[" + strCol + "] as [" + TableAlias + strCol + "], "))
                ' Drops the trailing ", " left by the last column.
                str.Remove(str.Length - 2, 2)

                str.Append(" from " + DA.GetTableName(DBName, TableName) + " as " + TableAlias)

                _SQLSelectString = str.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' Sets every column, the key BuchungsNr included, and has no where clause; Update appends the
    ''' row filter.
    ''' </summary>
    Private ReadOnly Property SQLUpdateString As String
        Get
            Static _SQLUpdateString As String = ""
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim str = New System.Text.StringBuilder

                Dim lstColumns = New System.Collections.Generic.List(Of String)
                lstColumns.AddRange(DBColumns)

                str.Append("update " + DA.GetTableName(DBName, TableName) + " set ")
                lstColumns.ForEach(Sub(strColName) str.Append("[" + strColName + "]=@" + strColName.Replace(" ", "_").Replace("-", "_") + ", "))
                str.Remove(str.Length - 2, 2)

                _SQLUpdateString = str.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property


    ''' <summary>
    ''' Takes at most six characters of each name: "OP" plus "Buchun" gives "OPBuchun".
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            Return Left(DBName, 6) + Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "BuchungenKunden"
        End Get
    End Property


    Public Sub New(pDA As Common.VB.Classes.DataAccess)
        _DA = pDA
    End Sub


    ''' <summary>
    ''' Shared so it can be passed as a delegate to DA.DBSelect; it reads columns by their aliased
    ''' names, so it only works on readers produced from SQLSelectString.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As System.Data.IDataReader) As Classes.DataClasses.OP_BuchungenKunden
        Dim obj As New Classes.DataClasses.OP_BuchungenKunden()

        obj.BuchungsNr = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "BuchungsNr"))
        obj.ProjektNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "ProjektNr"))
        obj.KundenNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenNr"))
        obj.KundenName = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenName"))
        obj.KundenStraße = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenStraße"))
        obj.KundenNKZ = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenNKZ"))
        obj.KundenPLZ = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenPLZ"))
        obj.KundenOrt = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "KundenOrt"))
        obj.RechnungsNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "RechnungsNr"))
        obj.Betrag = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(TableAlias + "Betrag"))
        obj.MWST = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(TableAlias + "MWST"))
        obj.Datum = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(TableAlias + "Datum"))
        obj.Fälligkeit = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "Fälligkeit"))
        obj.SkontoZeit = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "SkontoZeit"))
        obj.Skonto = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(TableAlias + "Skonto"))
        obj.Mahnstufe = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "Mahnstufe"))
        obj.Mahndatum = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(TableAlias + "Mahndatum"))
        obj.Buchungsart = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "Buchungsart"))
        obj.Bank = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "Bank"))
        obj.BuchungsNrBezug = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "BuchungsNrBezug"))
        obj.Ausbuchen = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(TableAlias + "Ausbuchen"))
        obj.GrundAusgebucht = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "GrundAusgebucht"))
        obj.RechnungsKZ = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(TableAlias + "RechnungsKZ"))
        obj.Paletten = Common.VB.Classes.DataAccess.CBool(pDataReader.Item(TableAlias + "Paletten"))
        obj.MandatID = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(TableAlias + "MandatID"))
        obj.MandatDatum = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(TableAlias + "MandatDatum"))

        Return obj
    End Function

    ''' <summary>
    ''' Keys equal the parameter names used by the insert and update texts; each column needs one
    ''' entry here, and a duplicate key would throw.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As Classes.DataClasses.OP_BuchungenKunden) As System.Collections.Generic.Dictionary(Of String, Object)
        Dim dict = New System.Collections.Generic.Dictionary(Of String, Object)

        dict.Add("BuchungsNr", pEntity.BuchungsNr)
        dict.Add("ProjektNr", pEntity.ProjektNr)
        dict.Add("KundenNr", pEntity.KundenNr)
        dict.Add("KundenName", pEntity.KundenName)
        dict.Add("KundenStraße", pEntity.KundenStraße)
        dict.Add("KundenNKZ", pEntity.KundenNKZ)
        dict.Add("KundenPLZ", pEntity.KundenPLZ)
        dict.Add("KundenOrt", pEntity.KundenOrt)
        dict.Add("RechnungsNr", pEntity.RechnungsNr)
        dict.Add("Betrag", pEntity.Betrag)
        dict.Add("MWST", pEntity.MWST)
        dict.Add("Datum", pEntity.Datum)
        dict.Add("Fälligkeit", pEntity.Fälligkeit)
        dict.Add("SkontoZeit", pEntity.SkontoZeit)
        dict.Add("Skonto", pEntity.Skonto)
        dict.Add("Mahnstufe", pEntity.Mahnstufe)
        dict.Add("Mahndatum", pEntity.Mahndatum)
        dict.Add("Buchungsart", pEntity.Buchungsart)
        dict.Add("Bank", pEntity.Bank)
        dict.Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
        dict.Add("Ausbuchen", pEntity.Ausbuchen)
        dict.Add("GrundAusgebucht", pEntity.GrundAusgebucht)
        dict.Add("RechnungsKZ", pEntity.RechnungsKZ)
        dict.Add("Paletten", pEntity.Paletten)
        dict.Add("MandatID", pEntity.MandatID)
        dict.Add("MandatDatum", pEntity.MandatDatum)

        Return dict
    End Function

    ''' <summary>
    ''' Removes every row of the given project number; on failure the message is set and nothing is
    ''' rethrown.
    ''' </summary>
    Public Sub Delete(pstrPrjNr As String,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' When the project number is empty or Nothing, the added "or [ProjektNr] is null" also
            ' removes rows that have no project number.
            Dim strSQL = "delete from " + DA.GetTableName(DBName, TableName) +
                            " where (" + "[ProjektNr] = @ProjektNr" + If(String.IsNullOrEmpty(pstrPrjNr), " or [ProjektNr] is null)", ")")
            Dim dict = New System.Collections.Generic.Dictionary(Of String, Object)

            dict.Add("ProjektNr", pstrPrjNr)

            DA.DBNonQuery(DBName, strSQL, dict)

        Catch ex As System.Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing rather than an empty list when no rows match or an error occurs, so callers
    ''' must test for Nothing before use.
    ''' </summary>
    Public Function GetByPrjNrList(pstrPrjNrList As System.Collections.Generic.List(Of String),
                     ByRef prefstrErrMsg As String) As System.Collections.Generic.List(Of Classes.DataClasses.OP_BuchungenKunden)
        Dim lst As System.Collections.Generic.List(Of Classes.DataClasses.OP_BuchungenKunden) = Nothing
        prefstrErrMsg = ""
        Try
            Dim dict = New System.Collections.Generic.Dictionary(Of String, Object)
            Dim strAddSQL = "where ("
            Dim i = 0
            ' Each project number gets its own numbered parameter, for example two numbers give
            ' "where (OPBuchun.[ProjektNr] = @ProjektNr1 or OPBuchun.[ProjektNr] = @ProjektNr2)".
            For Each strPrjNr In pstrPrjNrList
                i += 1
                strAddSQL += TableAlias + ".[ProjektNr] = @ProjektNr" + i.ToString + " or "
                dict.Add("ProjektNr" + i.ToString, strPrjNr)
            Next
            ' Trims the final " or " (four characters); an empty list yields "where (1 = 0)",
            ' which matches no row, and a list that is Nothing fails in the loop and is reported
            ' through the message.
            strAddSQL = If(i = 0, "where (1 = 0)", strAddSQL.Substring(0, strAddSQL.Length - 4) + ")")

            ' On error GetList returns an empty list and sets the message, so the Count test below
            ' leaves lst as Nothing.
            Dim _lst = GetList(strAddSQL, dict, prefstrErrMsg)
            If _lst.Count > 0 Then
                lst = _lst
            End If

        Catch ex As System.Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' Appends pstrAddSQL, usually a where clause using TableAlias, after the cached select; on
    ''' failure the empty list created first is returned along with the message.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String,
                     pdicParams As System.Collections.Generic.Dictionary(Of String, Object),
                     ByRef prefstrErrMsg As String) As System.Collections.Generic.List(Of Classes.DataClasses.OP_BuchungenKunden)
        Dim lst = New System.Collections.Generic.List(Of Classes.DataClasses.OP_BuchungenKunden)
        prefstrErrMsg = ""
        Try
            Dim strSQLComplete = SQLSelectString + " " + pstrAddSQL
            ' OfType keeps only the entities the reader callback produced, turning DBSelect's
            ' result into a typed list.
            lst = Enumerable.OfType(Of Classes.DataClasses.OP_BuchungenKunden)(DA.DBSelect(DBName, strSQLComplete, pdicParams, AddressOf CreateEntityFromDataReader, Nothing)).ToList
        Catch ex As System.Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return lst
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As System.Collections.Generic.List(Of Classes.DataClasses.OP_BuchungenKunden)
        ' An empty filter and no parameters read every row of the table.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    Public Sub Insert(pEntity As Classes.DataClasses.OP_BuchungenKunden,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The insert writes every column, including BuchungsNr, so the entity must already
            ' carry its key.
            Dim strSQL = SQLInsertString
            Dim dict = CreateParamsDictFromEntity(pEntity)

            DA.DBNonQuery(DBName, strSQL, dict)
        Catch ex As System.Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Sub Update(pEntity As Classes.DataClasses.OP_BuchungenKunden,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Every column is set, and the row is matched by its key BuchungsNr.
            Dim strSQL = SQLUpdateString + " where (" + "[BuchungsNr] = @BuchungsNr" + ")"
            ' The same dictionary serves the set list and the where clause, so @BuchungsNr is both
            ' assigned and used to find the row.
            Dim dict = CreateParamsDictFromEntity(pEntity)

            DA.DBNonQuery(DBName, strSQL, dict)
        Catch ex As System.Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

End Class
End Namespace
