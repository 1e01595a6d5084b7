' Represents one wage type from the Lohnarten table of the Nachka database. GetLohnarten reads
' every row, without filter or sort, through DataAccess.DBSelectDS and fills one object per row
' with InitByDataRow. GetLohnartTypKuerzel turns a numeric wage-type kind into a one-letter code.
Imports System.Linq
Imports Common.Classes
Imports Common.VB.Classes
Imports System.Collections.Generic
Namespace DataClasses

    Public Class Nachka_Lohnart
        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Lohnarten"

        Public Property RecordNr As Integer
        Public Property Nummer As String
        Public Property Bezeichnung As String
        Public Property Faktor As Double
        Public Property Festbetrag As Double
        Public Property ExportLohn As Boolean
        Public Property StundenNichtRechnen As Boolean
        ''' <summary>
        ''' Integer compared against enClsNachkLohnart values; GetLohnartTypKuerzel maps it to a
        ''' letter.
        ''' </summary>
        Public Property LohnartTyp As Integer

        Public Shared Function GetLohnarten(pDA As DataAccess) As List(Of Nachka_Lohnart)

            Dim result As New List(Of Nachka_Lohnart)
            Dim resultTemp As New List(Of Nachka_Lohnart)


            Dim sqlSelect As String = "select RecordNr, Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn,"
            sqlSelect &= " StundenNichtRechnen, LohnartTyp" &
                         " from " & pDA.GetFullTableName(Nachka_Lohnart.DBNAME, Nachka_Lohnart.TABLENAME)

            ' No parameters are passed because the statement has no filter, and an empty table
            ' gives an empty list.
            Dim dsTag As DataSet = pDA.DBSelectDS(Nachka_Lohnart.DBNAME, sqlSelect, Nothing)

            For Each Row As DataRow In dsTag.Tables(0).Rows
                Dim Lohnart As New Nachka_Lohnart
                Lohnart.InitByDataRow(Row)
                resultTemp.Add(Lohnart)
            Next

            result = resultTemp
            Return result

        End Function

        ''' <summary>
        ''' A value equal to enClsNachkLohnart.Produktiv gives "P". UNDEFINED and any value outside
        ''' the listed members both give an empty string.
        ''' </summary>
        Public Shared Function GetLohnartTypKuerzel(ByVal pintLohnartTyp As Integer) As String
            Select Case pintLohnartTyp
                Case enClsNachkLohnart.Fremdleistung
                    Return "F"
                Case enClsNachkLohnart.Produktiv
                    Return "P"
                Case enClsNachkLohnart.Sonstige
                    Return "S"
                Case enClsNachkLohnart.UNDEFINED
                    Return ""
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Befüllt die Properties mit den Daten der übergebenen Row
        ''' </summary>
        Private Sub InitByDataRow(pRow As DataRow)
            RecordNr = DataAccess.CInt(pRow("RecordNr"))
            Nummer = DataAccess.CStr(pRow("Nummer"))
            Bezeichnung = DataAccess.CStr(pRow("Bezeichnung"))
            Faktor = DataAccess.CDbl(pRow("Faktor"))
            Festbetrag = DataAccess.CDbl(pRow("Festbetrag"))
            ExportLohn = DataAccess.CBool(pRow("ExportLohn"))
            StundenNichtRechnen = DataAccess.CBool(pRow("StundenNichtRechnen"))
            ' Stored as the raw integer, so values that no enum member covers pass through
            ' unchanged.
            LohnartTyp = DataAccess.CInt(pRow("LohnartTyp"))
        End Sub

    End Class
End Namespace
