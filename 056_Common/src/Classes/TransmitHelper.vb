' Shared helpers for the transmit side: they create the Transmit table and a missing EMail column
' through a DataAccess object, read install state and the last company number from INI files, map
' program names to module numbers and fetch the company list. No instance is needed. The only
' shared state is one InstallInfo object, created on first use and reused by every later INI
' lookup. Every public method wraps its work in a Try block that catches any Exception and returns
' False, 0 or an empty list on failure. All but GetLetzteFirmenNr also pass a message back through
' a ByRef parameter.
Imports Common.VB.Classes
Imports LIC_Transmit_Interfaces

Namespace Classes
''' <summary>
''' Hilfsklasse
''' </summary>
Public Class TransmitHelper
#Region "Felder"
    ''' <summary>
    ''' Backing field for the lazily created InstallInfo; it stays Nothing until the first INI path
    ''' lookup.
    ''' </summary>
    Private Shared _InstallInfo As InstallInfo = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' InstallInfo Objekt um Schnittstellen-Infos zu ermitteln
    ''' </summary>
    Private Shared ReadOnly Property InstallInfo() As InstallInfo
        Get
            ' Created once on first access and then shared by every caller of this class.
            If IsNothing(_InstallInfo) Then
                _InstallInfo = New InstallInfo
            End If
            Return _InstallInfo
        End Get
    End Property
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Returns True when the Transmit table in the Velvelor database already exists or was just
    ''' created with its index; an existing table is left untouched, whatever columns it has.
    ''' </summary>
    Public Shared Function CreateTableVelvelorTransmit(ByVal pDA As DataAccess, ByRef prefstrErrMsg As String) As Boolean
        prefstrErrMsg = String.Empty

        Dim blnReturn As Boolean = False
        Dim strSQL As String

        Try
            If Not pDA.GetTableExists("Velvelor", "Transmit") Then
                Dim strTableName As String = pDA.GetTableName("Velvelor", "Transmit")

                strSQL = "CREATE TABLE " & strTableName
                ' Column types depend on the database kind: for DBType SQL the key becomes "INT
                ' IDENTITY(1,1) NOT NULL", for any other type "AUTOINCREMENT NOT NULL", and the
                ' other columns switch the same way between ntext/MEMO, INT/INTEGER and
                ' NVARCHAR(36)/VARCHAR(36).
                strSQL &= " ([RecordNr] " & If(pDA.DBType = DataAccess.EnumDBType.SQL, "INT IDENTITY(1,1)", "AUTOINCREMENT") & " NOT NULL"
                strSQL &= ", [Kunde] " & If(pDA.DBType = DataAccess.EnumDBType.SQL, "ntext", "MEMO") & " NULL"
                strSQL &= ", [LfdNr] " & If(pDA.DBType = DataAccess.EnumDBType.SQL, "INT", "INTEGER") & " NULL"
                strSQL &= ", [GUID] " & If(pDA.DBType = DataAccess.EnumDBType.SQL, "NVARCHAR(36)", "VARCHAR(36)") & " NULL"
                strSQL &= ", [WebDatum] " & If(pDA.DBType = DataAccess.EnumDBType.SQL, "INT", "INTEGER") & " NULL)"
                ' The table must exist before the index statement below can refer to it, so the
                ' two statements run in this order.
                pDA.DBNonQuery("Velvelor", strSQL, Nothing)

                ' Index and column are both named RecordNr; the table name is wrapped in brackets
                ' here, while the CREATE TABLE above uses it exactly as GetTableName returned it.
                strSQL = "CREATE UNIQUE INDEX [RecordNr] ON [" & strTableName & "]([RecordNr])"
                pDA.DBNonQuery("Velvelor", strSQL, Nothing)
            End If

            blnReturn = True
        Catch ex As Exception
            ' An exception from the existence check or from either statement ends up here, and
            ' blnReturn stays False.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Fuellt in der Kunde Tabelle die neuen Felder
    ''' </summary>
    Public Shared Function FeldKundeMailAnlegen(pDA As DataAccess, ByVal pstrDBName As String, ByVal pstrTableName As String, ByRef prefstrErrorMsg As String) As Boolean

        ' Collects only the columns that are missing, so calling this on a table that already has
        ' EMail changes nothing and still returns True.
        Dim dctFieldList As New Dictionary(Of String, String)
        FeldKundeMailAnlegen = False
        prefstrErrorMsg = String.Empty

        Try
            If Not (pDA.GetTableFieldExists(pstrDBName, pstrTableName, "EMail")) Then
                ' The width of 150 matches VelvelorAdressDaten.EMailMaxLen, so a value cut by that
                ' class fits the column.
                dctFieldList.Add("EMail", "nvarchar(150) NULL")
            End If

            If dctFieldList.Count > 0 Then
                pDA.AddFieldsInTable(pstrDBName, pstrTableName, dctFieldList)
            End If

            FeldKundeMailAnlegen = True
        Catch ex As Exception
            ' Unlike the other methods, this one returns the bare exception text, not the
            ' ErrorHelper format.
            prefstrErrorMsg = ex.Message.ToString
            FeldKundeMailAnlegen = False
        End Try
    End Function

    ''' <summary>
    ''' Bei Einstellungen - Programmstarter werden alle Methoden gezeigt, ist das Programm nicht installiert kommt es zu Fehlermeldungen
    ''' Daher wird für die einzelnen Programme geprüft, ob das Programm installiert ist
    ''' </summary>
    Public Shared Function GetIsProgramInstalledFromInstallInfoINI(ByVal pstrProgName As String, ByRef prefstrErrorMsg As String) As Boolean
        Dim strIniFile As String = ""
        Dim strResult As String = ""

        prefstrErrorMsg = ""

        Try
            ' Trailing backslashes are trimmed before appending, so "D:\Velvelor\" and
            ' "D:\Velvelor" both give "D:\Velvelor\Setups\InstallInfo.ini".
            strIniFile = InstallInfo.GetVelvelorPathServer.TrimEnd("\"c) & "\Setups\InstallInfo.ini"

            strResult = IniFileHelper.ReadFromIni("PROGRAMME", pstrProgName, "", strIniFile)

            If Not String.IsNullOrEmpty(strResult) Then
                ' Only the exact text "1" counts as installed; "0", " 1", "true" or an empty
                ' result all give False.
                If strResult = "1" Then
                    GetIsProgramInstalledFromInstallInfoINI = True
                Else
                    GetIsProgramInstalledFromInstallInfoINI = False
                End If
            Else
                GetIsProgramInstalledFromInstallInfoINI = False
            End If

        Catch ex As Exception
            prefstrErrorMsg = ErrorHelper.GetErrMsg(ex, True)
            GetIsProgramInstalledFromInstallInfoINI = False
        End Try
    End Function

    ''' <summary>
    ''' gibt die zuletzt bearbeitet FirmenNr zurück
    ''' - für die Voreinstellung beim Export
    ''' </summary>
    Public Shared Function GetLetzteFirmenNr() As Integer
        Dim intTmpFirmenNr As Integer

        Try
            ' Reads key Firma in section Letzte_Firma from the file that GetCalsavexIniFilePath
            ' names, passing "1" as the default value.
            Dim strResult As String = IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "1", InstallInfo.GetCalsavexIniFilePath())

            If Not String.IsNullOrEmpty(strResult) Then
                ' A value such as "3" gives 3. Text that CType cannot convert throws, so the
                ' method returns 0. An empty result leaves the local at 0.
                intTmpFirmenNr = CType(strResult, Integer)
            End If

            GetLetzteFirmenNr = intTmpFirmenNr

        Catch ex As Exception
            GetLetzteFirmenNr = 0
        End Try
    End Function

    ''' <summary>
    ''' gibt anhand des Programmnamen die ModulNr zurück
    ''' </summary>
    Public Shared Function GetModulNrByProgName(ByVal pstrProgName As String, ByRef prefstrErrorMsg As String) As Integer
        Try
            Dim intModulNr As Integer = 0

            ' Three program names are aliases for a differently named module, e.g. "WinOP" is
            ' looked up as "WinOpos"; the reassignment changes only the local copy of the ByVal
            ' parameter.
            Select Case pstrProgName
                Case "WinOP"
                    pstrProgName = "WinOpos"
                Case "OneNoteAddIn"
                    pstrProgName = "WinJournal"
                Case "WordAddIn"
                    pstrProgName = "WordMakro"
            End Select

            ' Builds a Modul for every value from GetModulEnums and takes the first whose
            ' ModulName equals the name ignoring case, so "winopos" and "WINOPOS" both match; no
            ' match leaves 0.
            Dim imp As Modul = Modul.GetModulEnums.Select(Function(enu) New Modul(enu)).ToList.FirstOrDefault(Function(m) String.Equals(m.ModulName, pstrProgName, StringComparison.InvariantCultureIgnoreCase))
            If Not IsNothing(imp) Then
                intModulNr = imp.ModulNr
            End If

            GetModulNrByProgName = intModulNr

        Catch ex As Exception
            ' prefstrErrorMsg is written only on this exception path.
            prefstrErrorMsg = ErrorHelper.GetErrMsg(ex, True)

            GetModulNrByProgName = 0
        End Try

    End Function

    Public Shared Function GetVelvelorFirmen(ByRef prefDA As DataAccess, ByRef prefstrErrMsg As String) As List(Of VelvelorFirma)
        prefstrErrMsg = String.Empty
        Try
            ' Sets FirmenNr to 0 on the caller's DataAccess before the repository is built from
            ' it; the object keeps that value after the call returns.
            prefDA.FirmenNr = 0

            'Liste der auf diesem Server eingetragenen Firmen holen
            Dim impSp As New VelvelorFirmaRepository(prefDA)
            Dim strError As String = ""
            Dim lstFirmen = impSp.GetList(strError)
            ' The repository reports failure through strError rather than an exception; in that
            ' case whatever list came back is dropped and an empty one returned.
            If Not String.IsNullOrEmpty(strError) Then
                prefstrErrMsg = "Fehler beim Lesen der FirmenAdresse aus der Datenbank" & vbNewLine & vbNewLine & strError
                Return New List(Of VelvelorFirma)
            Else
                Return lstFirmen
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            Return New List(Of VelvelorFirma)
        End Try
    End Function
#End Region

End Class
End Namespace
