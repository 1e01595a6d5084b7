' Stores the license in two places. LicFile writes the LicInfo text line to a plain file.
' Velvelor_LIC keeps the same line as the LicData column of one record in the LIC table of the
' Velvelor database, through DataAccess. CreateTable creates the license and registration tables
' when they are missing, ReadFromDB loads the first record and remembers its RecordNr, and
' WriteToDB updates that record or inserts record 1. ReadFromDB is meant to run before WriteToDB
' on the same object, because the RecordNr it sets decides between update and insert.
Imports Common.VB.Classes

Namespace Global.CommonLIC.Classes

    ''' <summary>Die Lizenz-Datei lic.register: der Lizenz-Inhalt als eine Textzeile.</summary>
    Public Class LicFile
        Public Property LicInfo As New LicInfo

        ''' <summary>Schreibt die Datei. Eine verschlüsselte Datei kann hier nicht erstellt werden (False).</summary>
        Public Function WriteToFile(pstrFilePath As String, pbolEncrypted As Boolean) As Boolean
            ' Returns False without touching the file when encryption is requested.
            If pbolEncrypted Then Return False
            ' Overwrites an existing file with the single line.
            System.IO.File.WriteAllText(pstrFilePath, LicInfo.ToTextLine())
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Lizenz-Datensatz der Tabelle Velvelor_LIC (globale Datenbank "Velvelor", unter Jet: LIC) und die Geräte-Registrierungen
    ''' in Velvelor_LIC_Reg.
    ''' </summary>
    Public Class Velvelor_LIC
        ''' <summary>
        ''' Passed together with the table names to DataAccess; Registration also uses DBName and
        ''' RegTableName for its queries.
        ''' </summary>
        Public Const DBName As String = "Velvelor"
        Public Const TableName As String = "LIC"
        Public Const RegTableName As String = "LIC_Reg"

        Public Property RecordNr As Integer
        Public Property LicFile As New LicFile

        ''' <summary>Legt die Tabellen an, wenn sie fehlen.</summary>
        Public Shared Sub CreateTable(pDataAccess As DataAccess)
            ' The license line has no length limit, so Jet gets MEMO and SQL Server gets
            ' NVARCHAR(MAX).
            Dim strText As String = If(pDataAccess.DBType = DataAccess.EnumDBType.JET, "MEMO", "NVARCHAR(MAX)")
            ' Each table is checked on its own, so a database that has LIC but lacks LIC_Reg gets
            ' only the missing table.
            If Not pDataAccess.GetTableExists(DBName, TableName) Then
                pDataAccess.DBNonQuery(DBName, "CREATE TABLE " & pDataAccess.GetFullTableName(DBName, TableName) &
                                       " (RecordNr INT NOT NULL PRIMARY KEY, LicData " & strText & ")", New Dictionary(Of String, Object))
            End If
            If Not pDataAccess.GetTableExists(DBName, RegTableName) Then
                ' The registration table has no key; one row per module and device is kept only by
                ' Registration's count check before its insert.
                pDataAccess.DBNonQuery(DBName, "CREATE TABLE " & pDataAccess.GetFullTableName(DBName, RegTableName) &
                                       " (ModulNr INT NOT NULL, DeviceName VARCHAR(255), DeviceID VARCHAR(255), RegDatum DATETIME)", New Dictionary(Of String, Object))
            End If
        End Sub

        ''' <summary>
        ''' Liest den Lizenz-Datensatz. False, wenn die Tabelle fehlt oder nicht gelesen werden kann;
        ''' True ohne Datensatz (RecordNr = 0) bei leerer Tabelle.
        ''' </summary>
        Public Function ReadFromDB(pDataAccess As DataAccess) As Boolean
            ' Resets first, so after a False return or an empty table RecordNr is 0 and LicInfo is
            ' empty.
            RecordNr = 0
            LicFile.LicInfo.Clear()
            If Not pDataAccess.GetTableExists(DBName, TableName) Then Return False
            Dim ds As DataSet = pDataAccess.DBSelectDS(DBName, "SELECT RecordNr, LicData FROM " & pDataAccess.GetFullTableName(DBName, TableName) &
                                                       " ORDER BY RecordNr", New Dictionary(Of String, Object))
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                ' Only the row with the lowest RecordNr is used; any further rows are ignored.
                Dim row As DataRow = ds.Tables(0).Rows(0)
                RecordNr = DataAccess.CInt(row("RecordNr"))
                LicFile.LicInfo.InitFromTextLine(DataAccess.CStr(row("LicData")))
            End If
            Return True
        End Function

        Public Sub WriteToDB(pDataAccess As DataAccess)
            ' Calling CreateTable lets the write work on a database that has no license table yet.
            CreateTable(pDataAccess)
            Dim dicParams As New Dictionary(Of String, Object) From {{"LicData", LicFile.LicInfo.ToTextLine()}}
            If RecordNr > 0 Then
                dicParams.Add("RecordNr", RecordNr)
                pDataAccess.DBNonQuery(DBName, "UPDATE " & pDataAccess.GetFullTableName(DBName, TableName) &
                                       " SET LicData = @LicData WHERE RecordNr = @RecordNr", dicParams)
            Else
                ' With RecordNr 0 (no record read), record 1 is inserted; if record 1 already
                ' exists the primary key rejects the insert, which is why ReadFromDB comes first.
                dicParams.Add("RecordNr", 1)
                pDataAccess.DBNonQuery(DBName, "INSERT INTO " & pDataAccess.GetFullTableName(DBName, TableName) &
                                       " (RecordNr, LicData) VALUES (@RecordNr, @LicData)", dicParams)
                ' Remembered so that a second WriteToDB on this object updates instead of
                ' inserting again.
                RecordNr = 1
            End If
        End Sub
    End Class

End Namespace
