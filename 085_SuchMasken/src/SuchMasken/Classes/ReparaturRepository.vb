' Reads repair records from the Repara Vormaske view and searches them by the text of their
' positions. Each public method builds SQL through the DataAccess passed to the constructor, runs
' it with DBSelectDS and maps the first result table. Every query method resets the ByRef error
' message first. On any exception it fills that message and returns an empty list instead of
' throwing.
Imports SuchMasken.Common.VB.Classes

Namespace SuchMasken.Classes

    Public Class ReparaturRepository

        Public ReadOnly Property DA() As DataAccess
            Get
                Return _DA
            End Get
        End Property
        Private _DA As DataAccess

        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Repara"
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Vormaske"
            End Get
        End Property

        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' Loads every Vormaske row with no filter and no order; each row becomes one Reparatur.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Reparatur)
            prefstrErrMsg = ""

            Try
                DA.GetTableName(DBName, TableName)

                Dim strCmd As String
                strCmd = "select AuszuführendeArbeiten, Bemerkung, BAdresse " &
                    ", Bestellzeichen , Endwert , GutschriftNr , HName1 , HName2 " &
                    ", HNr , HOrt , HPLZ , HTelefon , RechnungsNr , RecordNr" &
                    ", RepBDatum , RepBName , RepEDatum , RepEName , RepNr " &
                    ", RepSuchbegriff , Status" &
                    " from " & DA.GetTableName(DBName, TableName)

                ' Nothing is passed as the parameter set because the query has no placeholders.
                Dim ds As DataSet = DA.DBSelectDS(DBName, strCmd, Nothing)

                Dim lst As New List(Of Reparatur)
                For Each datRow As DataRow In ds.Tables(0).Rows
                    lst.Add(New Reparatur With {
                                .AuszuführendeArbeiten = DataAccess.CStr(datRow("AuszuführendeArbeiten")),
                                .Bemerkung = DataAccess.CStr(datRow("Bemerkung")),
                                .BAdresse = DataAccess.CStr(datRow("BAdresse")),
                                .Bestellzeichen = DataAccess.CStr(datRow("Bestellzeichen")),
                                .Endwert = DataAccess.CDbl(datRow("Endwert")),
                                .GutschriftNr = DataAccess.CStr(datRow("GutschriftNr")),
                                .HName1 = DataAccess.CStr(datRow("HName1")),
                                .HName2 = DataAccess.CStr(datRow("HName2")),
                                .HNr = DataAccess.CStr(datRow("HNr")),
                                .HOrt = DataAccess.CStr(datRow("HOrt")),
                                .HPLZ = DataAccess.CStr(datRow("HPLZ")),
                                .HTelefon = DataAccess.CStr(datRow("HTelefon")),
                                .RechnungsNr = DataAccess.CStr(datRow("RechnungsNr")),
                                .RecordNr = DataAccess.CInt(datRow("RecordNr")),
                                .RepBDatum = DataAccess.CDate(datRow("RepBDatum")),
                                .RepBName = DataAccess.CStr(datRow("RepBName")),
                                .RepEDatum = DataAccess.CDate(datRow("RepEDatum")),
                                .RepEName = DataAccess.CStr(datRow("RepEName")),
                                .RepNr = DataAccess.CStr(datRow("RepNr")),
                                .RepSuchbegriff = DataAccess.CStr(datRow("RepSuchbegriff")),
                                .Status = DataAccess.CStr(datRow("Status"))
                            })
                Next

                Return lst
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Reparatur)
            End Try
        End Function

        ''' <summary>
        ''' Returns the distinct Vormaske RecordNr values of repairs that have at least one position
        ''' whose Bezeichnung contains every word of the search term.
        ''' </summary>
        Public Function GetRecordNrListByPosBezSearchTerm(ByVal pstrPosBezSearchTerm As String, ByRef prefstrErrMsg As String) As List(Of Integer)
            prefstrErrMsg = ""

            Try

                ' Splits only on the space character; trimming and the filter below remove the
                ' empty pieces left by repeated spaces.
                Dim lstPosBezSearchTerm As List(Of String) = If(pstrPosBezSearchTerm, "").Split(Chr(32)).ToList
                lstPosBezSearchTerm = lstPosBezSearchTerm.Select(Function(strSearchTerm) strSearchTerm.Trim()).ToList
                ' A null or blank search term leaves this list empty.
                lstPosBezSearchTerm = lstPosBezSearchTerm.Where(Function(strSearchTerm) Not String.IsNullOrEmpty(strSearchTerm)).ToList

                Dim strCmd As String
                ' The inner join keeps only repairs that have at least one position; DISTINCT
                ' stops a repair from being listed once per matching position.
                strCmd = "select distinct rep.RecordNr As RepRecNr" &
                    " from " & DA.GetTableName("Repara", "Positionen") & " as pos" &
                    " inner join " & DA.GetTableName("Repara", "Vormaske") & " as rep" &
                    " on pos.RepNr = rep.RepNr"
                Dim dictParams As New Dictionary(Of String, Object)
                If lstPosBezSearchTerm.Count > 0 Then
                    ' All words must match the same position, because the conditions are joined
                    ' with "and" and each one checks pos.Bezeichnung. For "Tür Schloss" this gives
                    ' "pos.Bezeichnung like @PosBez0 and pos.Bezeichnung like @PosBez1".
                    strCmd &= " where " & String.Join(" and ", lstPosBezSearchTerm.Select(Function(strSearchTerm, intInd) "pos.Bezeichnung like @PosBez" & intInd))
                    For intInd As Integer = 0 To lstPosBezSearchTerm.Count - 1
                        ' Each word is wrapped in % so it matches anywhere in the text. The
                        ' parameter name uses the same index as the placeholder above, giving
                        ' PosBez0 = "%Tür%" and PosBez1 = "%Schloss%".
                        dictParams.Add("PosBez" & intInd, "%" & lstPosBezSearchTerm(intInd) & "%")
                    Next
                End If

                ' With no words there is no WHERE clause, so every repair with positions is
                ' returned, and no parameters are passed.
                Dim ds As DataSet = DA.DBSelectDS(DBName, strCmd, If(dictParams.Count > 0, dictParams, Nothing))

                Dim lst As New List(Of Integer)
                For Each datRow As DataRow In ds.Tables(0).Rows
                    lst.Add(DataAccess.CInt(datRow("RepRecNr")))
                Next

                Return lst
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Integer)
            End Try
        End Function

    End Class

End Namespace
