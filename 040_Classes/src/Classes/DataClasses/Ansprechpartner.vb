' Holds one contact person row and loads lists of them from one of several address databases
' chosen by address kind. The shared list functions build a SELECT through GetSQLReadString, which
' takes the database name from GetDBName and the physical table name from the DataAccess object.
' They then turn each DataRow into an instance through InitByDataRow. Errors never propagate: they
' are reported through the ByRef message string, and the caller then receives an empty list.
' AdressArt is not a column; it records which address kind the row was read for.
Imports Common.Classes

Namespace Classes.DataClasses
Public Class Ansprechpartner

    Public Const TABLENAME As String = "Ansprechpartner"

    Public Property AdressArt() As Adresse.EnumAdressArt
        Get
            Return _AdressArt
        End Get
        Set(ByVal value As Adresse.EnumAdressArt)
            _AdressArt = value
        End Set
    End Property
    ''' <summary>
    ''' Not reset by Clear, so a new instance keeps the enum's default until InitByDataRow sets it.
    ''' </summary>
    Private _AdressArt As Adresse.EnumAdressArt

    ''' <summary>
    ''' Builds an "attention of" line from the leading characters of Anrede, matched
    ''' case-sensitively. For example, Anrede "Fr. Dr." with Name "Beispiel" gives "z. Hd. Frau
    ''' Beispiel", and an unmatched Anrede such as "Dr." gives "z. Hd. Beispiel".
    ''' </summary>
    Public ReadOnly Property ZuHaenden As String
        Get
            Dim strRet As String = ""
            ' Len returns 0 for Nothing as well as for "", so both yield an empty result rather
            ' than a bare "z. Hd. ".
            If Len(Anrede) > 0 Then
                ' Select Case True runs the first Case whose prefix test is true; Left on a string
                ' shorter than the count returns the whole string, so "Fr" alone matches nothing.
                Select Case True
                    Case Left(Anrede, 4) = "Herr"
                        strRet = "z. Hd. Herrn " & Name
                    Case Left(Anrede, 3) = "Hr."
                        strRet = "z. Hd. Herrn " & Name
                    Case Left(Anrede, 4) = "Frau"
                        strRet = "z. Hd. Frau " & Name
                    Case Left(Anrede, 3) = "Fr."
                        strRet = "z. Hd. Frau " & Name
                    Case Left(Anrede, 4) = "Ehel"
                        strRet = "z. Hd. Eheleute " & Name
                    Case Left(Anrede, 4) = "Fami"
                        strRet = "z. Hd. Familie " & Name
                    Case Else
                        strRet = "z. Hd. " & Name
                End Select
            End If
            Return strRet
        End Get
    End Property

    Public Property RecordNr() As Integer
    Public Property KundenNr() As String
    Public Property Name() As String
    Public Property Anrede() As String
    Public Property Titel() As String
    Public Property Abteilung() As String
    Public Property Telefon() As String
    Public Property Autotelefon() As String
    Public Property Telefax() As String
    Public Property Erreichbar() As String
    Public Property Notizen() As String
    Public Property eMail() As String
    Public Property Geburtstag() As DateTime
    Public Property SAPAnsprechNr() As String
    Public Property Name2() As String
    Public Property Name3() As String
    Public Property Name4() As String
    Public Property Straße() As String
    Public Property PLZ() As String
    Public Property Ort() As String
    Public Property NKZ() As String

    ''' <summary>
    ''' Every string starts as "" and Geburtstag as 1/1/1900, so callers can read any property
    ''' without null checks.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    Private Sub Clear()
        Me.RecordNr = 0
        Me.KundenNr = ""
        Me.Name = ""
        Me.Anrede = ""
        Me.Titel = ""
        Me.Abteilung = ""
        Me.Telefon = ""
        Me.Autotelefon = ""
        Me.Telefax = ""
        Me.Erreichbar = ""
        Me.Notizen = ""
        Me.eMail = ""
        ' 1/1/1900 serves as the "no birthday" value; InitByDataRow uses the same date when the
        ' column yields nothing.
        Me.Geburtstag = #1/1/1900#
        Me.SAPAnsprechNr = ""
        Me.Name2 = ""
        Me.Name3 = ""
        Me.Name4 = ""
        Me.Straße = ""
        Me.PLZ = ""
        Me.Ort = ""
        Me.NKZ = ""
    End Sub

    ''' <summary>
    ''' Copies all column-backed properties one by one; AdressArt keeps this instance's value. A
    ''' Nothing source throws a NullReferenceException at the first access.
    ''' </summary>
    Public Sub Copy(pSource As Ansprechpartner)
        Me.RecordNr = pSource.RecordNr
        Me.KundenNr = pSource.KundenNr
        Me.Name = pSource.Name
        Me.Anrede = pSource.Anrede
        Me.Titel = pSource.Titel
        Me.Abteilung = pSource.Abteilung
        Me.Telefon = pSource.Telefon
        Me.Autotelefon = pSource.Autotelefon
        Me.Telefax = pSource.Telefax
        Me.Erreichbar = pSource.Erreichbar
        Me.Notizen = pSource.Notizen
        Me.eMail = pSource.eMail
        Me.Geburtstag = pSource.Geburtstag
        Me.SAPAnsprechNr = pSource.SAPAnsprechNr
        Me.Name2 = pSource.Name2
        Me.Name3 = pSource.Name3
        Me.Name4 = pSource.Name4
        Me.Straße = pSource.Straße
        Me.PLZ = pSource.PLZ
        Me.Ort = pSource.Ort
        Me.NKZ = pSource.NKZ
    End Sub

    ''' <summary>
    ''' Wraps GetAnsprechPartnerListe with a parameterised filter on KundenNr, so the customer
    ''' number is never concatenated into the SQL text.
    ''' </summary>
    Public Shared Function GetAnsprechPartnerListeByKundenNr(ByVal pDA As Common.Classes.DataAccess, ByVal penuAdressArt As Adresse.EnumAdressArt,
                                                             ByVal pstrKundenNr As String,
                                                             ByRef prefstrErrMsg As String) As List(Of Ansprechpartner)
        Dim retList As List(Of Ansprechpartner) = New List(Of Ansprechpartner)

        prefstrErrMsg = ""
        Try
            Dim strSQLWhere As String = "WHERE KundenNr=@KundenNr"
            Dim dctParams As New Dictionary(Of String, Object)
            dctParams.add("KundenNr", pstrKundenNr)
            ' The inner call clears and sets prefstrErrMsg itself; the Catch here only covers
            ' failures while building the parameters.
            retList = GetAnsprechPartnerListe(pDA, penuAdressArt, prefstrErrMsg, strSQLWhere, dctParams)
            

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
        Return retList
    End Function

    ''' <summary>
    ''' pstrSQLWhere may be given with or without the WHERE keyword. Its parameter names must match
    ''' keys in pParamsDict, and the dictionary may be Nothing when the filter has no parameters.
    ''' </summary>
    Public Shared Function GetAnsprechPartnerListe(ByVal pDA As Common.Classes.DataAccess, ByVal penuAdressArt As Adresse.EnumAdressArt,
                                                   ByRef prefstrErrMsg As String,
                                                   Optional ByVal pstrSQLWhere As String = "",
                                                   Optional pParamsDict As Dictionary(Of String, Object) = Nothing) As List(Of Ansprechpartner)
        Dim retList As List(Of Ansprechpartner) = New List(Of Ansprechpartner)

        prefstrErrMsg = ""
        Try
            'sql command
            Dim sqlSelect As String = GetSQLReadString(pDA, penuAdressArt)
            ' Example: "KundenNr=@KundenNr" becomes "... FROM t WHERE  KundenNr=@KundenNr ORDER BY
            ' KundenNr, Name"; a filter that already starts with "where " (any case, after
            ' trimming) gets no second keyword.
            If Not String.IsNullOrEmpty(pstrSQLWhere) Then
                If Not pstrSQLWhere.Trim.ToLower.StartsWith("where ") Then
                    sqlSelect &= " WHERE "
                End If
                sqlSelect &= " " & pstrSQLWhere
            End If
            ' The ORDER BY is appended after the filter, so pstrSQLWhere must not contain its own
            ' ORDER BY.
            sqlSelect &= " ORDER BY KundenNr, Name"

            'do it
            Dim ds As DataSet = pDA.DBSelectDS(GetDBName(penuAdressArt), sqlSelect, pParamsDict)
            ' Rows are collected in a temporary list and published only after the loop, so a
            ' failure on any row leaves the caller with an empty list instead of a partial one.
            Dim tmpList As List(Of Ansprechpartner) = New List(Of Ansprechpartner)
            For Each row As DataRow In ds.Tables(0).Rows
                Dim ans As New Ansprechpartner
                ' InitByDataRow resets the message to "" for each row, so after a failure the
                ' message describes the failing row only.
                If Not ans.InitByDataRow(row, penuAdressArt, prefstrErrMsg) Then
                    Exit Try
                End If
                tmpList.Add(ans)
            Next
            retList = tmpList

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
        Return retList
    End Function


    ''' <summary>
    ''' Maps the address kind to the database name passed to DataAccess; any kind not listed here,
    ''' including values added to the enum later, returns "".
    ''' </summary>
    Public Shared Function GetDBName(ByVal penuAdressArt As Adresse.EnumAdressArt) As String
        Select Case penuAdressArt
            Case Adresse.EnumAdressArt.Kunde
                Return "SKunde"

            Case Adresse.EnumAdressArt.Interessent
                Return "SInter"

            Case Adresse.EnumAdressArt.Lieferant
                Return "SLiefe"

            Case Adresse.EnumAdressArt.Architekt
                Return "SArchi"

            Case Adresse.EnumAdressArt.Sonstige
                Return "SAdres"

            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The column list must stay in step with the fields read in InitByDataRow; a column missing
    ''' here makes the row indexer throw there.
    ''' </summary>
    Private Shared Function GetSQLReadString(ByVal pDA As Common.Classes.DataAccess,
                                             ByVal penuAdressArt As Adresse.EnumAdressArt) As String

        Dim strRet As String

        strRet = "SELECT RecordNr, KundenNr, Name, Anrede, Titel, Abteilung, Telefon, Autotelefon, Telefax, Erreichbar, Notizen,"
        strRet &= " eMail, Geburtstag, SAPAnsprechNr, Name2, Name3, Name4, Straße, PLZ, Ort, NKZ"
        ' GetTableName resolves the physical table for TABLENAME inside the database chosen by the
        ' address kind.
        strRet &= " FROM " & pDA.GetTableName(GetDBName(penuAdressArt), TABLENAME)

        Return strRet
    End Function
    ''' <summary>
    ''' Returns False and fills prefstrErrMsg when a column is missing or a conversion throws.
    ''' Properties assigned before the failure keep their new values.
    ''' </summary>
    Private Function InitByDataRow(ByVal pRow As DataRow,
                                   ByVal penuAdressArt As Adresse.EnumAdressArt,
                                   ByRef prefstrErrMsg As String) As Boolean
        InitByDataRow = False
        prefstrErrMsg = ""
        Try
            Me.AdressArt = penuAdressArt
            Me.RecordNr = DataAccess.CInt(pRow("RecordNr"))
            Me.KundenNr = DataAccess.CStr(pRow("KundenNr"))
            Me.Name = DataAccess.CStr(pRow("Name"))
            Me.Anrede = DataAccess.CStr(pRow("Anrede"))
            Me.Titel = DataAccess.CStr(pRow("Titel"))
            Me.Abteilung = DataAccess.CStr(pRow("Abteilung"))
            Me.Telefon = DataAccess.CStr(pRow("Telefon"))
            Me.Autotelefon = DataAccess.CStr(pRow("Autotelefon"))
            Me.Telefax = DataAccess.CStr(pRow("Telefax"))
            Me.Erreichbar = DataAccess.CStr(pRow("Erreichbar"))
            Me.Notizen = DataAccess.CStr(pRow("Notizen"))
            Me.eMail = DataAccess.CStr(pRow("eMail"))
            ' The two-argument If substitutes 1/1/1900 when DataAccess.CDate yields Nothing,
            ' matching the default set by Clear.
            Me.Geburtstag = If(DataAccess.CDate(pRow("Geburtstag")), #1/1/1900#)
            Me.SAPAnsprechNr = DataAccess.CStr(pRow("SAPAnsprechNr"))
            Me.Name2 = DataAccess.CStr(pRow("Name2"))
            Me.Name3 = DataAccess.CStr(pRow("Name3"))
            Me.Name4 = DataAccess.CStr(pRow("Name4"))
            Me.Straße = DataAccess.CStr(pRow("Straße"))
            Me.PLZ = DataAccess.CStr(pRow("PLZ"))
            Me.Ort = DataAccess.CStr(pRow("Ort"))
            Me.NKZ = DataAccess.CStr(pRow("NKZ"))
            ' Assigning the function name makes True the return value only after every field was
            ' read; the Catch path leaves it False.
            InitByDataRow = True

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try

    End Function


End Class
End Namespace
