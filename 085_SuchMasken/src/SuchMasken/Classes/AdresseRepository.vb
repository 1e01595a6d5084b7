' Loads address records for one address group from that group's database and returns them as
' lists, reporting errors through a by-reference message instead of throwing. The group given to
' the constructor picks the database name through DBName, and every query reads the "Adressen"
' table in that database through the stored DataAccess. GetList turns each row into an Adresse
' tagged with the group. GetLieferantenKataloge works only for the supplier group and returns the
' distinct, non-empty DatanormKZ values in sorted order. On any exception both methods set the
' message and return an empty list, so callers must check the message to tell a failure from an
' empty result.
Imports Common.VB.Classes
Imports SuchMasken.Classes

Namespace SuchMasken.Classes
    Public Class AdresseRepository

        ''' <summary>
        ''' The group and the data access are assigned only here, so an instance stays bound to one
        ''' database for its whole lifetime.
        ''' </summary>
        Public Sub New(pDA As DataAccess, penuAdressgruppe As EnumAdressgruppe)
            _DA = pDA
            _Adressgruppe = penuAdressgruppe
        End Sub

        Public Function GetLieferantenKataloge(ByRef prefstrErrMsg As String) As List(Of String)
            prefstrErrMsg = ""
            Try
                ' Because this throw is inside the Try, a repository for any other group does not
                ' raise an exception. The Catch sets the message and returns an empty list.
                If Adressgruppe <> EnumAdressgruppe.Lieferant Then Throw New InvalidOperationException("Adressgruppe " & Adressgruppe.ToString & " <> Lieferant")

                Dim lstKataloge As New List(Of String)

                ' DISTINCT together with the null and empty-string filter returns each catalog
                ' code once. ORDER BY returns the codes sorted.
                Dim strSQL = "select distinct DatanormKZ" & " FROM " & DA.GetTableName(DBName, TableName) & " where not DatanormKZ is null and DatanormKZ <> ''" & " order by DatanormKZ"

                Dim ds = DA.DBSelectDS(DBName, strSQL, Nothing)
                For Each dr As DataRow In ds.Tables(0).Rows
                    lstKataloge.Add(DA.CStr(dr!DatanormKZ))
                Next

                Return lstKataloge
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of String)
            End Try

        End Function
        ''' <summary>
        ''' The query has no WHERE clause, so every row of the group's address table is loaded and
        ''' mapped.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Adresse)
            prefstrErrMsg = ""
            Try

                Dim strSQL = "select Branche, KundenNr, Name1, Name2, Name3, Name4, NKZ, Notizen, Ort, PLZ1, Postfach, RecordNr, Straße, Telefax, Telefon1, Telefon2, Mobil1, Mobil2"
                strSQL &= " from " & DA.GetTableName(DBName, TableName)

                Dim ds = DA.DBSelectDS(DBName, strSQL, Nothing)
                Dim lstAdressen As New List(Of Adresse)
                For Each dr As DataRow In ds.Tables(0).Rows
                    ' The SELECT has no group column, so each Adresse takes its group from the
                    ' repository.
                    lstAdressen.Add(New Adresse With {.Adressgruppe = Adressgruppe,
                                                      .Branche = DA.CStr(dr!Branche),
                                                      .KundenNr = DA.CStr(dr!KundenNr),
                                                      .Name1 = DA.CStr(dr!Name1),
                                                      .Name2 = DA.CStr(dr!Name2),
                                                      .Name3 = DA.CStr(dr!Name3),
                                                      .Name4 = DA.CStr(dr!Name4),
                                                      .NKZ = DA.CStr(dr!NKZ),
                                                      .Notizen = DA.CStr(dr!Notizen),
                                                      .Ort = DA.CStr(dr!Ort),
                                                      .PLZ1 = DA.CStr(dr!PLZ1),
                                                      .Postfach = DA.CStr(dr!Postfach),
                                                      .RecordNr = DA.CInt(dr!RecordNr),
                                                      .Straße = DA.CStr(dr!Straße),
                                                      .Telefax = DA.CStr(dr!Telefax),
                                                      .Telefon1 = DA.CStr(dr!Telefon1),
                                                      .Telefon2 = DA.CStr(dr!Telefon2),
                                                      .Mobil1 = DA.CStr(dr!Mobil1),
                                                      .Mobil2 = DA.CStr(dr!Mobil2)})
                Next

                Return lstAdressen
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Adresse)
            End Try

        End Function

        Private _Adressgruppe As EnumAdressgruppe
        Private ReadOnly Property Adressgruppe As EnumAdressgruppe
            Get
                Return _Adressgruppe
            End Get
        End Property

        Private _DA As DataAccess
        Public ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public ReadOnly Property DBName As String
            Get
                ' For example, Kunde yields "SKunde". A value outside these five cases yields an
                ' empty name, which the methods still pass on to GetTableName and DBSelectDS.
                Select Case Adressgruppe
                    Case EnumAdressgruppe.Kunde : Return "SKunde"
                    Case EnumAdressgruppe.Interessent : Return "SInter"
                    Case EnumAdressgruppe.Lieferant : Return "SLiefe"
                    Case EnumAdressgruppe.Architekt : Return "SArchi"
                    Case EnumAdressgruppe.Sonstige : Return "SAdres"
                    Case Else : Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' This is Shared because every group uses the same table name, and only the database
        ''' differs.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Adressen"
            End Get
        End Property


    End Class
End Namespace
