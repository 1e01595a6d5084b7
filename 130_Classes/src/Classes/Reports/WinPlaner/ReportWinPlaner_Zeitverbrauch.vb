' Time-consumption report per employee. GetFields reads the XML and sums the Stunden of the
' Lohnwert rows per employee and pay type into a new LohnwertSummiert table. It links both the
' detail and the summed rows to Mitarbeiter and drops the Variablen table. GetVariables reads the
' same XML again and turns the first Variablen row into name/value pairs. The two methods are
' therefore independent and do not share state.
Imports System.Data
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinPlaner
    ''' <summary>
    ''' Drucken Zeitverbrauch
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReportWinPlaner_Zeitverbrauch
        Inherits LLReportBaseClass

#Region "Properties"


        ''' <summary>
        ''' Built on the first read of FormulaDefaultEntries and cached after that.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Zeitverbrauch" & " " & "WinReport" & ModulCollection.ModulWinPlaner_Zeitverbrauch
            End Get
        End Property

        ''' <summary>
        ''' Holds one "Standard" entry for WinPlaner\Zeitverbrauch.lst, under the section name
        ''' above.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(Me._FormulaDefaultEntries) Then
                    Me._FormulaDefaultEntries = New List(Of ReportFile)
                    Me._FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(Me.DefaultReportFilePath, "WinPlaner\Zeitverbrauch.lst"), True, ModulCollection.ModulWinPlaner_Zeitverbrauch, Me.FormulaSection))
                End If

                Return Me._FormulaDefaultEntries
            End Get
        End Property

#End Region

#Region "Constructor"


#End Region

#Region "Destructor"

#End Region

#Region "Methods"
        ''' <summary>
        ''' Liefert den Dateinamen des LL-Dokuments
        ''' </summary>
        ''' <returns>Filename</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultXML() As String

            ' Default data file is WinPlaner\Zeitverbrauch.xml, under DefaultXMLFilePath.
            GetDefaultXML = IO.Path.Combine(Me.DefaultXMLFilePath, "WinPlaner\Zeitverbrauch.xml")

        End Function

        ''' <summary>
        ''' Liefert das Datenset des LL-Dokuments zurück
        ''' </summary>
        ''' <returns>End-Dataset. Wenn etwas nicht stimmt Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetFields() As Object

            ' On any failure the caller receives this empty DataSet.
            GetFields = New DataSet
            Try

                '----- Datenset filtern ---
                Dim LohnwertDataSet As New DataSet
                ' The XML must provide the tables Mitarbeiter, Lohnwert and Variablen. Any of them
                ' missing ends in the Catch block.
                LohnwertDataSet.ReadXml(Me.XML)


                '----- Summierte Lohnart-Tabelle ------
                Dim LohnwertSummiertTable As New DataTable
                LohnwertSummiertTable.TableName = "LohnwertSummiert"
                ' All four columns are strings, so the running total in Stunden is kept as
                ' formatted text.
                LohnwertSummiertTable.Columns.Add("MitarbeiterNummer", Type.GetType("System.String"), "")
                LohnwertSummiertTable.Columns.Add("LohnartBezeichnung", Type.GetType("System.String"), "")
                LohnwertSummiertTable.Columns.Add("LohnartNummer", Type.GetType("System.String"), "")

                LohnwertSummiertTable.Columns.Add("Stunden", Type.GetType("System.String"), "")


                '--------- Stunden Zählen ----------------

                For Each MitarbeiterRow As DataRow In LohnwertDataSet.Tables("Mitarbeiter").Rows

                    ' Picks the Lohnwert rows of the current employee by matching
                    ' MitarbeiterNummer as text.
                    For Each LohnwertRow As DataRow In LohnwertDataSet.Tables("Lohnwert").Select("MitarbeiterNummer = '" & CStr(MitarbeiterRow("MitarbeiterNummer")) & "'")         'Lohnwerte des Mitarbeiters
                        ' Looks for an existing summary row for this employee and pay-type number.
                        ' Each pair therefore ends up with one row, whatever the order of the
                        ' Lohnwert rows.
                        Dim tmplohnrow() As DataRow = LohnwertSummiertTable.Select("MitarbeiterNummer = '" & CStr(MitarbeiterRow("MitarbeiterNummer")) & "' AND LohnartNummer = '" & CStr(LohnwertRow("LohnartNummer")) & "'")
                        Dim lohnrow As DataRow = Nothing
                        If tmplohnrow.Length > 0 Then
                            lohnrow = tmplohnrow(0)
                        Else
                            lohnrow = LohnwertSummiertTable.NewRow
                            lohnrow("MitarbeiterNummer") = CStr(MitarbeiterRow("MitarbeiterNummer"))
                            lohnrow("LohnartBezeichnung") = CStr(LohnwertRow("LohnartBezeichnung"))
                            lohnrow("LohnartNummer") = CStr(LohnwertRow("LohnartNummer"))
                            ' A new summary row starts at "0", so the addition below works the
                            ' same for the first row and for later ones.
                            lohnrow("Stunden") = "0"
                            LohnwertSummiertTable.Rows.Add(lohnrow)
                        End If

                        ' CDbl parses and ToString formats in the current culture, so the stored
                        ' text can be read back on the next addition. For example, 0 + 7.5 gives
                        ' 7.50, and adding 1.25 then gives 8.75, shown with the culture's decimal
                        ' separator.
                        lohnrow("Stunden") = (CDbl(lohnrow("Stunden")) + CDbl(LohnwertRow("Stunden"))).ToString("0.00")
                    Next

                Next

                LohnwertDataSet.Tables.Add(LohnwertSummiertTable)

                ' The relation enforces constraints. MitarbeiterNummer must be unique in
                ' Mitarbeiter, and each Lohnwert row must belong to an existing employee, or Add
                ' throws.
                Dim DataRelation As New DataRelation("Mitarbeiter_Lohnwert", LohnwertDataSet.Tables("Mitarbeiter").Columns("MitarbeiterNummer"), LohnwertDataSet.Tables("Lohnwert").Columns("MitarbeiterNummer"))
                LohnwertDataSet.Relations.Add(DataRelation)
                DataRelation = New DataRelation("Mitarbeiter_LohnwertSummiert", LohnwertDataSet.Tables("Mitarbeiter").Columns("MitarbeiterNummer"), LohnwertDataSet.Tables("LohnwertSummiert").Columns("MitarbeiterNummer"))
                LohnwertDataSet.Relations.Add(DataRelation)

                '------- Aus DataSet die Variablen entfernen --------------------
                LohnwertDataSet.Tables.Remove("Variablen")

                '----- Rückgabe -------------------
                GetFields = LohnwertDataSet

            Catch ex As Exception
                ' Shows the exception, and the function then returns the empty DataSet.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Function

        ''' <summary>
        ''' Gibt Variablen zurück
        ''' </summary>
        ''' <returns>Dictionary mit Variablen</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetVariables() As Dictionary(Of String, Object)
            ' Default result, returned unchanged if reading fails. GetFields drops the Variablen
            ' table, so this method reads the XML again on its own.
            GetVariables = New Dictionary(Of String, Object)

            Try
                Dim out As New Dictionary(Of String, Object)

                Dim RaumbuchDataset As New DataSet
                RaumbuchDataset.ReadXml(Me.XML)

                ' Only the first Variablen row is used. If the table has no rows, the lookup
                ' throws and the empty dictionary is returned.
                Dim VariablenRow As DataRow = RaumbuchDataset.Tables("Variablen").Rows(0)

                For i As Integer = 0 To RaumbuchDataset.Tables("Variablen").Columns.Count - 1
                    Dim sName As String = RaumbuchDataset.Tables("Variablen").Columns(i).ColumnName
                    Dim ovalue As Object = VariablenRow(i)

                    ' Keys are the column names, which are unique within the table, so Add cannot
                    ' hit a duplicate key. Values keep the types the column had after ReadXml.
                    out.Add(sName, ovalue)

                Next

                GetVariables = out

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Function
#End Region

    End Class


End Namespace
