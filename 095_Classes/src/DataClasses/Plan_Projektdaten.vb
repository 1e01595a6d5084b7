' Loads rows of the Plan database's Projektdaten table as objects. GetProjektdaten builds a select
' over a table alias, appends caller SQL, runs it through DataAccess with optional parameters and
' passes each returned row to InitByDataRow, which maps columns to properties. The same
' pbolInclExtTable flag goes to both methods, so Suchbegriff is read only when it was selected.
Imports Common.VB.Classes

Namespace DataClasses
   Public Class Plan_Projektdaten

      ''' <summary>
      ''' Used together with TABLENAME to resolve the full table name, and alone as the database for
      ''' DBSelectDS.
      ''' </summary>
      Public Const DBNAME As String = "Plan"
      Public Const TABLENAME As String = "Projektdaten"


#Region "  S_Projektdaten "

      ''' <summary> Projektdaten </summary>
      Public Property GUID As String
      ''' <summary> Das Projekt ist ein Nachtrag/Reparatur. </summary>
      Public Property Reparatur As Boolean
      ''' <summary> Projektnummer. </summary>
      Public Property PrjNr As String
      ''' <summary> Datum der letzten Bearbeitung. </summary>
      Public Property Datum As Date
      ''' <summary> Aktuelle Nummer für den Index. </summary>
      Public Property Nummer As String
      ''' <summary> Die Index-Nummer für die zugehörigen Standardprojekte. </summary>
      Public Property StdPrjIndex As Long

      ''' <summary>
      ''' Filled only when pbolInclExtTable is set; otherwise it keeps its default value.
      ''' </summary>
      Public Property Suchbegriff As String

#End Region

#Region "  Access methodes "


      ''' <summary> Liste von Projektdaten. </summary>
      Public Shared Function GetProjektdaten(ByVal pDA As DataAccess, Optional pstrAdditionalSQL As String = "",
            Optional ByVal pdicParams As Dictionary(Of String, Object) = Nothing, Optional ByVal pstrTblAlias As String = "",
            Optional pbolInclExtTable As Boolean = False) As List(Of Plan_Projektdaten)
         Dim oResult As New List(Of Plan_Projektdaten)
         Dim oList As New List(Of Plan_Projektdaten)
         Dim strSql As String
         Dim oData As DataSet
         Dim oRow As DataRow
         Dim oData_Projektdaten As Plan_Projektdaten

         ' With no alias given, columns read e.g. "TblPrjDaten.GUID" and the from clause ends "as
         ' TblPrjDaten".
         If String.IsNullOrEmpty(pstrTblAlias) Then pstrTblAlias = "TblPrjDaten"

         strSql = "select " & pstrTblAlias & ".GUID, " & pstrTblAlias & ".Reparatur, " & pstrTblAlias & ".PrjNr, " & pstrTblAlias & ".Datum, "
         strSql &= pstrTblAlias & ".Nummer, " & pstrTblAlias & ".StdPrjIndex"

         If pbolInclExtTable Then
            ' Added without the alias; InitByDataRow reads it by this bare column name.
            strSql &= ", Suchbegriff"
         End If

         strSql &= " from " & pDA.GetFullTableName(DBNAME, TABLENAME) & " as " & pstrTblAlias
         ' Appended after the from clause with one space, so joins, where or order by clauses fit
         ' here; their parameters come through pdicParams.
         If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then
            ' Zusätzliche SQL-Kriterien: Korrektes Format durch den Aufrufer sicherstellen!
            strSql &= " " & pstrAdditionalSQL
         End If

         oData = pDA.DBSelectDS(DBNAME, strSql, pdicParams)

         ' Only the first result table is read; no rows give an empty list.
         For Each oRow In oData.Tables(0).Rows
            oData_Projektdaten = New Plan_Projektdaten
            oData_Projektdaten.InitByDataRow(oRow, pbolInclExtTable)
            oList.Add(oData_Projektdaten)
         Next

         oResult = oList

         Return oResult
      End Function

      ''' <summary> Objekt mit Daten aus DataRow initialisieren </summary>
      ''' <param name="pbolInclExtTable">Einschluss einer evtl. vorhandenen Erweiterungstabelle.</param>
      Private Sub InitByDataRow(ByVal pRow As DataRow, Optional pbolInclExtTable As Boolean = False)

         GUID = DataAccess.CStr(pRow("GUID"))
         Reparatur = DataAccess.CBool(pRow("Reparatur"))
         Nummer = DataAccess.CStr(pRow("Nummer"))
         PrjNr = DataAccess.CStr(pRow("PrjNr"))
         ' If the conversion yields Nothing, the date falls back to 1 January 1900.
         Datum = If(DataAccess.CDate(pRow("Datum")), New Date(1900, 1, 1))
         StdPrjIndex = DataAccess.CLng(pRow("StdPrjIndex"))
         If pbolInclExtTable Then
            Suchbegriff = DataAccess.CStr(pRow("Suchbegriff"))
         End If

      End Sub

#End Region

   End Class
End Namespace
