' Loads every row of the Lohnarten table in the Nachka database into Nachka_Lohnart objects and
' turns a LohnartTyp code into a one-letter abbreviation. GetLohnarten builds a fixed column list
' and resolves the table name through the DataAccess instance. It runs the query and hands each
' row to the private InitByDataRow, so the columns named in the query and in InitByDataRow must
' stay the same.
Imports Common.VB.Classes

Namespace Classes.DataClasses

    Public Class Nachka_Lohnart

        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Lohnarten"

#Region "Properties"

        Public Property RecordNr As Integer
        Public Property Nummer As String
        Public Property Bezeichnung As String
        Public Property Faktor As Double
        Public Property Festbetrag As Double
        Public Property ExportLohn As Boolean
        Public Property StundenNichtRechnen As Boolean
        Public Property LohnartTyp As Integer

#End Region

#Region "Functions"

        ''' <summary>
        ''' Fills every property from one result row, converting each value through the DataAccess
        ''' helpers; a row that lacks any of these columns makes the DataRow lookup throw.
        ''' </summary>
        Private Sub InitByDataRow(ByVal pRow As DataRow)

            Me.RecordNr = DataAccess.CInt(pRow("RecordNr"))
            Me.Nummer = DataAccess.CStr(pRow("Nummer"))
            Me.Bezeichnung = DataAccess.CStr(pRow("Bezeichnung"))
            Me.Faktor = DataAccess.CDbl(pRow("Faktor"))
            Me.Festbetrag = DataAccess.CDbl(pRow("Festbetrag"))
            Me.ExportLohn = DataAccess.CBool(pRow("ExportLohn"))
            Me.StundenNichtRechnen = DataAccess.CBool(pRow("StundenNichtRechnen"))
            Me.LohnartTyp = DataAccess.CInt(pRow("LohnartTyp"))

        End Sub

        Public Shared Function GetLohnarten(ByVal pDA As DataAccess) As List(Of Nachka_Lohnart)

            GetLohnarten = New List(Of Nachka_Lohnart)

            Dim arrReturn As New List(Of Nachka_Lohnart)

            'Holen aller Tabelleneinträge
            Dim sqlSelect As String

            sqlSelect = "select RecordNr, Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn,"
            ' Both constants go to GetFullTableName, so the qualified table name is built by
            ' DataAccess rather than written here.
            sqlSelect &= " StundenNichtRechnen, LohnartTyp from " & pDA.GetFullTableName(DBNAME, TABLENAME)

            Dim dtblResult As DataSet = pDA.DBSelectDS(DBNAME, sqlSelect, Nothing)
            ' Only the first table of the DataSet is read, and an empty result gives an empty
            ' list.
            For Each dRow As DataRow In dtblResult.Tables(0).Rows
                Dim Lohnart As New Nachka_Lohnart
                Lohnart.InitByDataRow(dRow)
                arrReturn.Add(Lohnart)
            Next

            Return arrReturn
        End Function

        Public Shared Function GetLohnartTypKuerzel(ByVal pintLohnartTyp As Integer) As String

            ' Type 4 gives "F", 2 gives "P" and 3 gives "S"; 0, 1 and any other value give an
            ' empty string, so callers can concatenate the result without a null check.
            Select Case pintLohnartTyp
                Case 4
                    Return "F"
                Case 2
                    Return "P"
                Case 3
                    Return "S"
                Case 0
                    Return ""
                Case Else
                    Return ""
            End Select

        End Function

#End Region

    End Class

End Namespace
