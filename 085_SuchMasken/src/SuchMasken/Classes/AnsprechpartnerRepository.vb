' Loads contact-person rows for one address group and turns them into Ansprechpartner objects. The
' constructor fixes the DataAccess and the group, and DBName maps that group to a database name.
' The cached select joins that database's Ansprechpartner table with its Adressen table to add the
' customer's Name1 as KundenName. The public GetList runs that query through the private overload,
' which maps each row, and turns any exception into an error message plus an empty list.
Imports Common.VB.Classes
Imports DATA = SuchMasken.Classes

Namespace SuchMasken.Classes
Public Class AnsprechpartnerRepository

#Region "Properties"

    Private ReadOnly Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
    End Property
    Private _Adressgruppe As EnumAdressgruppe

    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property
    Private _DA As Common.VB.Classes.DataAccess

    Public ReadOnly Property DBName As String
        Get
            ' The database name chosen here is used for both table-name lookups and for running
            ' the query itself.
            Select Case Me.Adressgruppe
                Case EnumAdressgruppe.Kunde
                    Return "SKunde"
                Case EnumAdressgruppe.Interessent
                    Return "SInter"
                Case EnumAdressgruppe.Lieferant
                    Return "SLiefe"
                Case EnumAdressgruppe.Architekt
                    Return "SArchi"
                Case EnumAdressgruppe.Sonstige
                    Return "SAdres"
                ' Any other group value yields an empty name, which is passed on unchanged to
                ' DA.GetTableName and DBSelectDS.
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Private ReadOnly Property SQLSelectString As String
        Get
            ' Built on first use and cached; since DBName depends only on the group set in the
            ' constructor, the cached text holds for the repository's lifetime, and the inner join
            ' leaves out contacts whose KundenNr has no row in Adressen.
            If String.IsNullOrEmpty(_SQLSelectString) Then
                _SQLSelectString = "select ap.Abteilung, ap.Anrede, ap.Autotelefon, ap.eMail, ap.Erreichbar, ap.Geburtstag, ap.KundenNr, ap.Name, ap.Name2, ap.Name3, ap.Name4, ap.NKZ, ap.Notizen, ap.Ort, ap.PLZ, ap.RecordNr, ap.Straße, ap.Telefax, ap.Telefon, ap.Titel, k.Name1 As KundenName from " & Me.DA.GetTableName(Me.DBName, TableName) & " as ap inner join " & Me.DA.GetTableName(Me.DBName, "Adressen") & " as k on ap.KundenNr = k.KundenNr"
            End If
            Return _SQLSelectString
        End Get
    End Property
    Private _SQLSelectString As String = ""

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Ansprechpartner"
        End Get
    End Property

#End Region

#Region "CTOR"

    ''' <summary>
    ''' Neither value has a setter, so a repository always queries one group through one DataAccess.
    ''' </summary>
    Public Sub New(pDA As DataAccess, penuAdressgruppe As EnumAdressgruppe)
        _DA = pDA
        _Adressgruppe = penuAdressgruppe
    End Sub

#End Region

#Region "Methods"

    ''' <summary>Liefert die Liste der Ansprechpartner zurück.</summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of DATA.Ansprechpartner)

        ' Cleared first, so a successful call leaves an empty message; callers can tell a failure
        ' from an empty result only by this text.
        prefstrErrMsg = ""
        Try
            Return GetList(Me.SQLSelectString, Nothing, prefstrErrMsg)
        Catch ex As Exception
            ' Exceptions from the query or the row mapping end here; the caller gets the message
            ' and an empty list, never Nothing.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of DATA.Ansprechpartner)
        End Try

    End Function

    ''' <summary>Liefert die Liste der Ansprechpartner zur übergebenen Abfrage.</summary>
    Private Function GetList(ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of DATA.Ansprechpartner)

        prefstrErrMsg = ""
        ' Only the first table of the result is read, and the column names used below must match
        ' the select's aliases, notably KundenName for k.Name1.
        Dim ds = Me.DA.DBSelectDS(Me.DBName, pstrSQL, pdicParams)
        Dim belist As New List(Of DATA.Ansprechpartner)

        For Each row As DataRow In ds.Tables(0).Rows
            ' Adressgruppe is not a column; each object gets this repository's group.
            belist.Add(New DATA.Ansprechpartner() With {
                  .Adressgruppe = Me.Adressgruppe,
                  .Abteilung = DataAccess.CStr(row("Abteilung")),
                  .Anrede = DataAccess.CStr(row("Anrede")),
                  .Autotelefon = DataAccess.CStr(row("Autotelefon")),
                  .eMail = DataAccess.CStr(row("eMail")),
                  .Erreichbar = DataAccess.CStr(row("Erreichbar")),
                  .Geburtstag = DataAccess.CDate(row("Geburtstag")),
                  .KundenNr = DataAccess.CStr(row("KundenNr")),
                  .Name = DataAccess.CStr(row("Name")),
                  .Name2 = DataAccess.CStr(row("Name2")),
                  .Name3 = DataAccess.CStr(row("Name3")),
                  .Name4 = DataAccess.CStr(row("Name4")),
                  .NKZ = DataAccess.CStr(row("NKZ")),
                  .Notizen = DataAccess.CStr(row("Notizen")),
                  .Ort = DataAccess.CStr(row("Ort")),
                  .PLZ = DataAccess.CStr(row("PLZ")),
                  .RecordNr = DataAccess.CInt(row("RecordNr")),
                  .Straße = DataAccess.CStr(row("Straße")),
                  .Telefax = DataAccess.CStr(row("Telefax")),
                  .Telefon = DataAccess.CStr(row("Telefon")),
                  .Titel = DataAccess.CStr(row("Titel")),
                  .KundenName = DataAccess.CStr(row("KundenName"))
                  })
        Next

        Return belist

    End Function

#End Region

End Class
End Namespace
