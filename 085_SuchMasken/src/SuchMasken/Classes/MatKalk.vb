' Holds material pricing entries and loads them all from the MatKalk table of the Firmen database,
' following the same pattern as LohnKalkRepository. LeistungRepository.GetList matches them by
' Nummer, falling back to the entry with DefaultMatgruppe set.
Namespace SuchMasken.Classes
Public Class MatKalk

    Public Property DefaultMatgruppe As Boolean
    Public Property Gemeinkosten As Double
    Public Property Gewinn As Double
    Public Property Nummer As Integer

End Class

Public Class MatKalkRepository

    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess)
        Me._DA = pDA
    End Sub

    Public Shared ReadOnly Property DBName As String
        Get
            Return "Firmen"
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "MatKalk"
        End Get
    End Property

    Private _DA As Common.VB.Classes.DataAccess
    Public ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' prefstrErrMsg is cleared first, so only a non-empty message signals failure. An exception
    ''' yields an empty list, just as an empty table does.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of MatKalk)

        prefstrErrMsg = ""
        Dim functionReturnValue As List(Of MatKalk)

        Try

            Dim SQL As String = "select DefaultMatgruppe, Gemeinkosten, Gewinn, Nummer"
            SQL = SQL & " from " & DA.GetTableName(MatKalkRepository.DBName, MatKalkRepository.TableName)

            Dim ds As DataSet = DA.DBSelectDS(MatKalkRepository.DBName, SQL, Nothing)

            Dim oList As New List(Of MatKalk)
            For Each oDataRow As DataRow In ds.Tables(0).Rows
                Dim o As New MatKalk With {
                    .DefaultMatgruppe = DA.CBool(oDataRow("DefaultMatgruppe")),
                    .Gemeinkosten = DA.CDbl(oDataRow("Gemeinkosten")),
                    .Gewinn = DA.CDbl(oDataRow("Gewinn")),
                    .Nummer = DA.CInt(oDataRow("Nummer"))
                }
                oList.Add(o)
            Next

            functionReturnValue = oList

        Catch ex As Exception

            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            functionReturnValue = New List(Of MatKalk)

        End Try

        Return functionReturnValue

    End Function

End Class
End Namespace
