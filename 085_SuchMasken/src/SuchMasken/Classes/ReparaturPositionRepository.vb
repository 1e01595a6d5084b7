' Reads the items (positions) of one repair from the Repara Positionen table and turns each row
' into a Position object. The caller passes in a DataAccess, which supplies the table name and
' runs the query. Errors are not thrown: they come back through a ByRef message, and the method
' then returns an empty list.
Imports SuchMasken.Common.VB.Classes

Namespace SuchMasken.Classes

    Public Class ReparaturPositionRepository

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
                Return "Positionen"
            End Get
        End Property

        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' Returns positions sorted by LfdNr. An empty list means either no rows were found or an
        ''' error occurred, so callers must check prefstrErrMsg to tell the two apart.
        ''' </summary>
        Public Function GetListByRepNr(ByVal pstrRepNr As String, ByRef prefstrErrMsg As String) As List(Of Position)
            prefstrErrMsg = ""

            Try
                Dim strCmd As String
                strCmd = "select RepNr, LfdNr, Bezeichnung, Nr, PosNr, Menge, Mengeneinheit, EHPreis, Festpreis"
                strCmd &= " from " & DA.GetTableName(DBName, TableName)
                ' For a null or empty number, the extra "or [RepNr] is null" also returns
                ' positions that have no RepNr at all, next to any stored with an empty one.
                strCmd &= " where ([RepNr] = @RepNr" & If(String.IsNullOrEmpty(pstrRepNr), " or [RepNr] is null)", ")")
                strCmd &= " order by LfdNr"

                Dim dictParams As New Dictionary(Of String, Object)
                ' The value is passed as a parameter, not built into the SQL text.
                dictParams.Add("RepNr", pstrRepNr)
                Dim ds As DataSet = DA.DBSelectDS(DBName, strCmd, dictParams)

                Dim lst As New List(Of Position)
                For Each datRow As DataRow In ds.Tables(0).Rows
                    ' Columns are renamed on the way in: RepNr goes to PrjRepNr and Nr goes to
                    ' LeistNr.
                    lst.Add(New Position With {
                                .PrjRepNr = DataAccess.CStr(datRow("RepNr")),
                                .LfdNr = DataAccess.CInt(datRow("LfdNr")),
                                .Bezeichnung = DataAccess.CStr(datRow("Bezeichnung")),
                                .LeistNr = DataAccess.CStr(datRow("Nr")),
                                .PosNr = DataAccess.CStr(datRow("PosNr")),
                                .Menge = DataAccess.CDbl(datRow("Menge")),
                                .Mengeneinheit = DataAccess.CStr(datRow("Mengeneinheit")),
                                .EHPreis = DataAccess.CDbl(datRow("EHPreis")),
                                .Festpreis = DataAccess.CDbl(datRow("Festpreis"))
                            })
                Next

                Return lst
            Catch ex As Exception
                ' The message is produced by ErrorHelper from the caught exception.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Position)
            End Try
        End Function

    End Class

End Namespace
