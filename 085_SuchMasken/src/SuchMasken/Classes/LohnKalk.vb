' Holds labour pricing entries and loads all of them from the LohnKalk table of the Firmen
' database. LeistungRepository.GetList matches records to these entries by Nummer and falls back
' to the entry with DefaultLohngruppe set.
Namespace SuchMasken.Classes
Public Class LohnKalk

    Public Property BezLohn As Double
    ''' <summary>
    ''' Marks the fallback entry; nothing here limits it to one row.
    ''' </summary>
    Public Property DefaultLohngruppe As Boolean
    Public Property Gemeinkosten As Double
    Public Property Gewinn As Double
    Public Property Nummer As Integer

End Class

Public Class LohnKalkRepository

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
            Return "LohnKalk"
        End Get
    End Property

    Private _DA As Common.VB.Classes.DataAccess
    Public ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Reads every row, unfiltered, in the order the database returns them. prefstrErrMsg is
    ''' cleared first, so an empty message after the call means success. On an exception the result
    ''' is an empty list with the message set, which looks the same as an empty table except for the
    ''' message.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LohnKalk)

        prefstrErrMsg = ""
        Dim functionReturnValue As List(Of LohnKalk)

        Try

            Dim SQL As String = "select BezLohn, DefaultLohngruppe, Gemeinkosten, Gewinn, Nummer"
            SQL = SQL & " from " & DA.GetTableName(LohnKalkRepository.DBName, LohnKalkRepository.TableName)

            Dim ds As DataSet = DA.DBSelectDS(LohnKalkRepository.DBName, SQL, Nothing)

            Dim oList As New List(Of LohnKalk)
            For Each oDataRow As DataRow In ds.Tables(0).Rows
                Dim o As New LohnKalk With {
                    .BezLohn = DA.CDbl(oDataRow("BezLohn")),
                    .DefaultLohngruppe = DA.CBool(oDataRow("DefaultLohngruppe")),
                    .Gemeinkosten = DA.CDbl(oDataRow("Gemeinkosten")),
                    .Gewinn = DA.CDbl(oDataRow("Gewinn")),
                    .Nummer = DA.CInt(oDataRow("Nummer"))
                }
                oList.Add(o)
            Next

            functionReturnValue = oList

        Catch ex As Exception

            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            functionReturnValue = New List(Of LohnKalk)

        End Try

        Return functionReturnValue

    End Function

End Class
End Namespace
