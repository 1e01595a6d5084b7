' Adresse holds one address record from one of several address tables, which one being chosen by
' EnumAdressArt, and turns its fields into display text: a name in "first name last name" order, a
' letter salutation and a multi-line postal block. ReadFromDB and GetAdressenListe build their
' SELECT through GetSQLReadString, which gets the physical table from pDA.GetTableName using
' GetDBName and TABLENAME. They run it with DBSelectDS and fill each instance through
' InitByDataRow. Failures never escape as exceptions; they come back as a False result or an empty
' list plus a message in the ByRef string. Clear resets every field to "" or Manuell and is used
' by the constructor and around ReadFromDB.
Imports Classes.Entities
Imports Common.VB.Classes

Namespace Classes.Entities
Public Class Adresse
    ''' <summary>
    ''' Logical table name; it is always combined with the per-type name from GetDBName in
    ''' pDA.GetTableName to build the FROM clause.
    ''' </summary>
    Public Const TABLENAME = "Adressen"

    Public Enum EnumAdressArt
        Manuell = 0
        Kunde = 1
        Interessent = 2
        Lieferant = 3
        Architekt = 4
        Sonstige = 5
        ''' <summary>
        ''' Unbekannt has the same value 0 as Manuell, so the two cannot be told apart at run time
        ''' and both map to code "M" and folder "Manuell".
        ''' </summary>
        Unbekannt = Manuell
    End Enum

    ''' <summary>
    ''' One-letter codes for the address types; GetAdressArt and GetAdressKuerzel translate between
    ''' these and EnumAdressArt.
    ''' </summary>
    Public Const KZLMANUE = "M"
    Public Const KZLKUNDE = "K"
    Public Const KZLINTER = "I"
    Public Const KZLLIEFE = "L"
    Public Const KZLARCHI = "A"
    Public Const KZLSONST = "S"

    Private _AdressArt As EnumAdressArt
    Property AdressArt() As EnumAdressArt
        Get
            Return _AdressArt
        End Get
        Set(value As EnumAdressArt)
            _AdressArt = value
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field; it is derived from AdressArt on every read, so changing AdressArt
    ''' changes the code.
    ''' </summary>
    Public ReadOnly Property AdressKuerzel() As String
        Get
            Return Adresse.GetAdressKuerzel(AdressArt)
        End Get
    End Property

    ' Property-Funktionen für die Darstellung aufbereiteter Werte
    Public ReadOnly Property Name1VornameVorNachname As String
        Get
            Dim strErg As String
            Dim strName As String

            ' Appending "" guarantees a String even if Name1 is Nothing, so the comma search below
            ' works on an empty string.
            strName = Name1 & ""
            ' Only the first comma splits the name. Example: "Meier, Hans" becomes "Hans Meier",
            ' while "Meier, Hans, jun." becomes "Hans, jun. Meier". A name without a comma is only
            ' trimmed.
            Dim pos = InStr(strName, ",")
            If (pos > 0) Then
                Dim strName1 As String = Trim(Left(strName, pos - 1))
                Dim strVorname As String = Trim(Mid(strName, pos + 1))
                strName = strVorname & " " & strName1
            End If

            strErg = Trim(strName)
            Return strErg
        End Get
    End Property

    ' Property-Funktionen für die Darstellung aufbereiteter Werte
    Public ReadOnly Property BriefAnredezeile() As String
        Get
            Dim strErg As String
            ' Delegates to the shared GetBriefAnredezeile, which decides between BriefAnsprech,
            ' AdressAnrede and the surname part of Name1.
            strErg = Adresse.GetBriefAnredezeile(BriefAnsprech, AdressAnrede, Name1)

            Return strErg
        End Get
    End Property

    Public ReadOnly Property PLZ() As String
        Get
            ' PLZ2 is chosen only when there is no street, a Postfach is set and PLZ2 is filled;
            ' in every other case PLZ1 is returned. GetAnschrift applies its own condition, which
            ' does not look at Straße.
            Return If(String.IsNullOrEmpty(Me.Straße) And Not String.IsNullOrEmpty(Me.Postfach) And Not String.IsNullOrEmpty(Me.PLZ2), Me.PLZ2, Me.PLZ1)
        End Get
    End Property

    Public ReadOnly Property StraßeOderPostfach() As String
        Get
            ' When both are filled the street wins here; "Postfach " plus the number is shown only
            ' when Straße is empty. GetAnschrift gives the Postfach priority instead.
            Return If(String.IsNullOrEmpty(Me.Straße) And Not String.IsNullOrEmpty(Me.Postfach), "Postfach " & Me.Postfach, Me.Straße)
        End Get
    End Property

    ' Properties der Tabelle
    Private _AdressAnrede As String
    Public Property AdressAnrede() As String
        Get
            Return _AdressAnrede
        End Get
        Set(value As String)
            _AdressAnrede = value
        End Set
    End Property
    Private _BriefAnsprech As String
    Public Property BriefAnsprech() As String
        Get
            Return _BriefAnsprech
        End Get
        Set(value As String)
            _BriefAnsprech = value
        End Set
    End Property
    Private _KundenNr As String
    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            _KundenNr = value
        End Set
    End Property
    Private _Name1 As String
    Public Property Name1() As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            _Name1 = value
        End Set
    End Property
    Private _Name2 As String
    Public Property Name2() As String
        Get
            Return _Name2
        End Get
        Set(value As String)
            _Name2 = value
        End Set
    End Property
    Private _Name3 As String
    Public Property Name3() As String
        Get
            Return _Name3
        End Get
        Set(value As String)
            _Name3 = value
        End Set
    End Property
    Private _Name4 As String
    Public Property Name4() As String
        Get
            Return _Name4
        End Get
        Set(value As String)
            _Name4 = value
        End Set
    End Property
    Private _Straße As String
    Public Property Straße() As String
        Get
            Return _Straße
        End Get
        Set(value As String)
            _Straße = value
        End Set
    End Property
    Private _Postfach As String
    Public Property Postfach() As String
        Get
            Return _Postfach
        End Get
        Set(value As String)
            _Postfach = value
        End Set
    End Property

    ''' <summary>
    ''' Country prefix; GetAnschrift writes it before the postal code, joined by a hyphen.
    ''' </summary>
    Private _NKZ As String
    Public Property NKZ() As String
        Get
            Return _NKZ
        End Get
        Set(value As String)
            _NKZ = value
        End Set
    End Property

    Private _PLZ1 As String
    Public Property PLZ1() As String
        Get
            Return _PLZ1
        End Get
        Set(value As String)
            _PLZ1 = value
        End Set
    End Property

    ''' <summary>
    ''' Postal code that GetAnschrift and PLZ use together with a Postfach.
    ''' </summary>
    Private _PLZ2 As String
    Public Property PLZ2() As String
        Get
            Return _PLZ2
        End Get
        Set(value As String)
            _PLZ2 = value
        End Set
    End Property
    ''' <summary>
    ''' Read through DataAccess.CInt; it stays 0 after Clear.
    ''' </summary>
    Private _RecordNr As Integer
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            _RecordNr = value
        End Set
    End Property
    Private _Ort As String
    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            _Ort = value
        End Set
    End Property
    Private _Telefon1 As String
    Public Property Telefon1() As String
        Get
            Return _Telefon1
        End Get
        Set(value As String)
            _Telefon1 = value
        End Set
    End Property
    Private _Telefon2 As String
    Public Property Telefon2() As String
        Get
            Return _Telefon2
        End Get
        Set(value As String)
            _Telefon2 = value
        End Set
    End Property
    Private _Telefax As String
    Public Property Telefax() As String
        Get
            Return _Telefax
        End Get
        Set(value As String)
            _Telefax = value
        End Set
    End Property
    Private _Branche As String
    Public Property Branche() As String
        Get
            Return _Branche
        End Get
        Set(value As String)
            _Branche = value
        End Set
    End Property
    Private _Notizen As String
    Public Property Notizen() As String
        Get
            Return _Notizen
        End Get
        Set(value As String)
            _Notizen = value
        End Set
    End Property

    ''' <summary>
    ''' Calling Clear makes every string property start as "" rather than Nothing, which the display
    ''' properties rely on.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Besides the constructor, ReadFromDB calls this before a read and again after any failed
    ''' read, so a failed read never leaves stale or partial data.
    ''' </summary>
    Public Sub Clear()
        _AdressArt = EnumAdressArt.Manuell
        _AdressAnrede = ""
        _BriefAnsprech = ""
        _KundenNr = ""
        _Name1 = ""
        _Name2 = ""
        _Name3 = ""
        _Name4 = ""
        _Straße = ""
        _Postfach = ""
        _NKZ = ""
        _PLZ1 = ""
        _PLZ2 = ""
        _RecordNr = 0
        _Ort = ""
        _Telefon1 = ""
        _Telefon2 = ""
        _Telefax = ""
        _Branche = ""
        _Notizen = ""
    End Sub

    ''' <summary>
    ''' Copies every backing field of pSource into this instance, AdressArt included. A Nothing
    ''' source raises a NullReferenceException at the first field.
    ''' </summary>
    Public Sub Copy(pSource As Adresse)
        _AdressArt = pSource._AdressArt
        _AdressAnrede = pSource._AdressAnrede
        _BriefAnsprech = pSource._BriefAnsprech
        _KundenNr = pSource._KundenNr
        _Name1 = pSource._Name1
        _Name2 = pSource._Name2
        _Name3 = pSource._Name3
        _Name4 = pSource._Name4
        _Straße = pSource._Straße
        _Postfach = pSource._Postfach
        _NKZ = pSource._NKZ
        _PLZ1 = pSource._PLZ1
        _PLZ2 = pSource._PLZ2
        _RecordNr = pSource._RecordNr
        _Ort = pSource._Ort
        _Telefon1 = pSource._Telefon1
        _Telefon2 = pSource._Telefon2
        _Telefax = pSource._Telefax
        _Branche = pSource._Branche
        _Notizen = pSource._Notizen
    End Sub

    ''' <summary>
    ''' The code is upper-cased first, so "k" and "K" both give Kunde. "M", an empty string and any
    ''' unknown code fall to Manuell. A Nothing argument throws at ToUpper.
    ''' </summary>
    Shared Function GetAdressArt(pstrAdressKuerzel As String) As EnumAdressArt
        Dim resEnuAnsprechpartnerArt As EnumAdressArt = EnumAdressArt.Manuell

        Select Case pstrAdressKuerzel.ToUpper()
            Case KZLKUNDE
                resEnuAnsprechpartnerArt = EnumAdressArt.Kunde
            Case KZLINTER
                resEnuAnsprechpartnerArt = EnumAdressArt.Interessent
            Case KZLLIEFE
                resEnuAnsprechpartnerArt = EnumAdressArt.Lieferant
            Case KZLARCHI
                resEnuAnsprechpartnerArt = EnumAdressArt.Architekt
            Case KZLSONST
                resEnuAnsprechpartnerArt = EnumAdressArt.Sonstige
            Case Else
                resEnuAnsprechpartnerArt = EnumAdressArt.Manuell
        End Select

        Return resEnuAnsprechpartnerArt
    End Function
    ''' <summary>
    ''' This is the inverse of GetAdressArt. Manuell, Unbekannt and any integer outside the enum all
    ''' give "M".
    ''' </summary>
    Public Shared Function GetAdressKuerzel(penuAdressArt As EnumAdressArt) As String
        Dim resKuerzel As String = KZLMANUE

        Select Case penuAdressArt
            Case EnumAdressArt.Kunde
                resKuerzel = KZLKUNDE
            Case EnumAdressArt.Interessent
                resKuerzel = KZLINTER
            Case EnumAdressArt.Lieferant
                resKuerzel = KZLLIEFE
            Case EnumAdressArt.Architekt
                resKuerzel = KZLARCHI
            Case EnumAdressArt.Sonstige
                resKuerzel = KZLSONST
            Case Else
                resKuerzel = KZLMANUE
        End Select

        Return resKuerzel
    End Function

    ''' <summary>
    ''' Loads every record of one address type, sorted by KundenNr. If any row fails to convert or
    ''' any exception occurs, the caller gets an empty list and the message; no partial list is
    ''' returned.
    ''' </summary>
    Public Shared Function GetAdressenListe(pDA As Common.VB.Classes.DataAccess, penuAdressArt As Adresse.EnumAdressArt, ByRef prefstrErrMsg As String) As List(Of Adresse)
        Dim resliste = New List(Of Adresse)
        prefstrErrMsg = ""

        Try
            ' The ORDER BY is appended after the bare FROM clause that GetSQLReadString returns.
            Dim sqlstr = Adresse.GetSQLReadString(pDA, penuAdressArt) & " Order By KundenNr"

            ' No parameters are needed because this query has no WHERE clause.
            Dim ds = pDA.DBSelectDS(Adresse.GetDBName(penuAdressArt), sqlstr, Nothing)
            Dim liste = New List(Of Adresse)

            For Each row As DataRow In ds.Tables(0).Rows
                ' This local variable shadows the class name, so Adresse.InitByDataRow below calls
                ' the private instance method on this new object.
                Dim Adresse As New Adresse
                If Not Adresse.InitByDataRow(row, penuAdressArt, prefstrErrMsg) Then
                    ' Exit Try skips the assignment of liste to resliste, so a conversion error
                    ' yields the empty list and the message set by InitByDataRow.
                    Exit Try
                End If
                liste.Add(Adresse)
            Next
            resliste = liste

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try

        Return resliste
    End Function

    ''' <summary>
    ''' Builds a postal block in which every line ends with vbCrLf and empty parts are skipped.
    ''' Example: AdressAnrede "Herr", Name1 "Meier, Hans", Straße "Weg 1", NKZ "D", PLZ1 "12345",
    ''' Ort "Stadt" and pbolMitAnrede True give "Herr", "Hans Meier", "Weg 1" and "D-12345 Stadt".
    ''' </summary>
    Function GetAnschrift(pbolMitAnrede As Boolean) As String
        Dim resstr As String = ""

        ' Despite the names, strAzeile1 collects the whole result, while strAzeile2 holds only the
        ' country, postal code and place line.
        Dim strAzeile1 As String = ""    ' Anrede
        Dim strAzeile2 As String = ""    ' Name1, 2, 3,

        If pbolMitAnrede AndAlso Not String.IsNullOrEmpty(Me.AdressAnrede) Then
            strAzeile1 += Me.AdressAnrede & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name1VornameVorNachname) Then
            strAzeile1 += Me.Name1VornameVorNachname & vbCrLf
        End If

        If Not String.IsNullOrEmpty(Me.Name2) Then
            strAzeile1 += Me.Name2 & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name3) Then
            strAzeile1 += Me.Name3 & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name4) Then
            strAzeile1 += Me.Name4 & vbCrLf
        End If
        ' Zeile StraßeOderPostfach

        If Not String.IsNullOrEmpty(Me.Postfach) Then
            ' The Postfach takes priority over Straße here, the opposite of StraßeOderPostfach.
            strAzeile1 += "Postfach " & Me.Postfach & vbCrLf
        ElseIf Not String.IsNullOrEmpty(Me.Straße) Then
            strAzeile1 += Me.Straße & vbCrLf
        End If

        ' Zeile NKZ & PLZ & Ort
        strAzeile2 = ""
        If Not String.IsNullOrEmpty(Me.NKZ) Then
            ' The country code is joined to the postal code with a hyphen, as in "D-12345".
            strAzeile2 += Me.NKZ & "-"
        End If
        ' With Postfach filled, PLZ2 is taken when it is set, else PLZ1.
        If Not String.IsNullOrEmpty(Me.Postfach) And Not String.IsNullOrEmpty(Me.PLZ2) Then
            strAzeile2 += Me.PLZ2 & " "
        Else : strAzeile2 += Me.PLZ1 & " "
        End If
        ' The postal code step always leaves a trailing space, which the Trim below removes when
        ' Ort is empty.
        If Not String.IsNullOrEmpty(Me.Ort) Then
            strAzeile2 += Me.Ort
        End If

        If Not String.IsNullOrEmpty(strAzeile2) Then
            strAzeile1 += strAzeile2.Trim() & vbCrLf
        End If

        resstr = strAzeile1

        Return resstr
    End Function

    ''' <summary>
    ''' Checks run in order. A BriefAnsprech starting with a title is turned into a full salutation,
    ''' and any other non-empty BriefAnsprech is returned unchanged. Only an empty BriefAnsprech
    ''' falls back to AdressAnrede plus the surname from Name1, and otherwise to the generic
    ''' salutation.
    ''' </summary>
    Private Shared Function GetBriefAnredezeile(pstrBriefAnsprech As String, pstrAdressAnrede As String, pstrName1 As String) As String
        Dim resstr = ""
        Select Case True
            Case (Left(pstrBriefAnsprech, 4) = "Herr" Or Left(pstrBriefAnsprech, 3) = "Hr.")
                ' The title "Herr " or "Hr. " is dropped. Example: "Herr Meier" and "Hr. Meier" give
                ' "Sehr geehrter Herr Meier, ".
                resstr = "Sehr geehrter Herr " + Mid(pstrBriefAnsprech, If(Left(pstrBriefAnsprech, 3) = "Hr.", 5, 6)) + ", "
            ' For "Frau"/"Fr." the text is kept whole, title included. Example: "Frau Meier" gives
            ' "Sehr geehrte Frau Meier, ".
            Case (Left(pstrBriefAnsprech, 4) = "Frau" Or Left(pstrBriefAnsprech, 3) = "Fr.")
                resstr = "Sehr geehrte " + pstrBriefAnsprech + ", "
            Case (Left(pstrBriefAnsprech, 8) = "Eheleute")
                resstr = "Sehr geehrte " + pstrBriefAnsprech + ", "
            Case (Left(pstrBriefAnsprech, 7) = "Familie")
                resstr = "Sehr geehrte " + pstrBriefAnsprech + ", "
            ' Free text such as a complete salutation is returned as entered, without the ", "
            ' that the other branches append.
            Case Len(pstrBriefAnsprech) > 0
                resstr = pstrBriefAnsprech
            Case Else
                ' Only the part before the first comma is kept as the surname. Example: "Meier,
                ' Hans" gives "Meier". The parameter is ByVal, so the caller's Name1 is unchanged.
                If InStr(pstrName1, ",") > 0 Then
                    pstrName1 = Left(pstrName1, InStr(pstrName1, ",") - 1)
                End If
                ' Trimming lets "Herr " and similar padded database values still match the exact
                ' comparisons below.
                pstrAdressAnrede = Trim(pstrAdressAnrede)
                Select Case True
                    Case (pstrAdressAnrede = "Herr" Or pstrAdressAnrede = "Hr.")
                        resstr = "Sehr geehrter Herr " + pstrName1 + ", "
                    Case (pstrAdressAnrede = "Frau" Or pstrAdressAnrede = "Fr.")
                        resstr = "Sehr geehrte Frau " + pstrName1 + ", "
                    ' Example: AdressAnrede "Familie" and Name1 "Meier" give "Sehr geehrte Familie
                    ' Meier, ".
                    Case (pstrAdressAnrede = "Eheleute") Or (pstrAdressAnrede = "Familie")
                        resstr = "Sehr geehrte " + pstrAdressAnrede + " " + pstrName1 + ", "
                    Case Else
                        ' Used when AdressAnrede is empty or matches none of the titles above.
                        resstr = "Sehr geehrte Damen und Herren, "
                End Select
        End Select
        Return resstr

    End Function

    ''' <summary>
    ''' Maps the type to the database name passed to DBSelectDS and GetTableName. Manuell and
    ''' Unbekannt have no case and get "".
    ''' </summary>
    Shared Function GetDBName(penuAdressArt As Adresse.EnumAdressArt) As String
        Dim resstr = ""

        Select Case penuAdressArt
            Case EnumAdressArt.Kunde
                resstr = "SKunde"
            Case EnumAdressArt.Interessent
                resstr = "SInter"
            Case EnumAdressArt.Lieferant
                resstr = "SLiefe"
            Case EnumAdressArt.Architekt
                resstr = "SArchi"
            Case EnumAdressArt.Sonstige
                resstr = "SAdres"
        End Select

        Return resstr
    End Function

    ''' <summary>
    ''' Folder names for documents by type; every value outside the listed cases, Manuell included,
    ''' maps to "Manuell".
    ''' </summary>
    Shared Function GetDokuFolderName(penuAdressArt As EnumAdressArt) As String
        Dim resstr = ""
        Select Case penuAdressArt
            Case EnumAdressArt.Architekt
                resstr = "Architekten"
            Case EnumAdressArt.Interessent
                resstr = "Interessenten"
            Case EnumAdressArt.Kunde
                resstr = "Kunden"
            Case EnumAdressArt.Lieferant
                resstr = "Lieferanten"
            Case EnumAdressArt.Sonstige
                resstr = "Sonstige"
            Case Else
                resstr = "Manuell"
        End Select
        Return resstr
    End Function

    ''' <summary>
    ''' Manuell addresses share one folder with no number level. Every other type gets a subfolder
    ''' per number. Example: Kunde with KundenNr "1001" gives "Kunden\1001".
    ''' </summary>
    Shared Function GetDokuPathSubDir(pstrKundenNr As String, penuAdressArt As Adresse.EnumAdressArt) As String
        Dim resstr As String

        resstr = GetDokuFolderName(penuAdressArt)
        If penuAdressArt <> Adresse.EnumAdressArt.Manuell Then
            resstr += "\" & pstrKundenNr
        End If
        Return resstr
    End Function

    ''' <summary>
    ''' Instance form of the shared overload, using this record's KundenNr and AdressArt.
    ''' </summary>
    Function GetDokuPathSubDir() As String
        Dim resstr As String

        resstr = Adresse.GetDokuPathSubDir(Me.KundenNr, Me.AdressArt)

        Return resstr
    End Function

    ''' <summary>
    ''' Returns only SELECT and FROM, so callers append their own WHERE or ORDER BY. The column list
    ''' must contain every column that InitByDataRow reads, or the conversion there throws.
    ''' </summary>
    Private Shared Function GetSQLReadString(pDA As Common.VB.Classes.DataAccess, penuAdressArt As Adresse.EnumAdressArt) As String

        Dim resstr As String = "SELECT KundenNr, Name1, Name2, Name3, Name4, AdressAnrede, BriefAnsprech, Straße, Postfach, NKZ, PLZ1, PLZ2, RecordNr" _
                            & ", Ort, Telefon1, Telefon2, Telefax, Branche, Notizen" _
                            & " FROM " & pDA.GetTableName(Adresse.GetDBName(penuAdressArt), Adresse.TABLENAME)

        Return resstr
    End Function
    ''' <summary>
    ''' AdressArt comes from the parameter, not from the row, because the query does not select it.
    ''' On a missing column or a failed conversion it returns False with the exception message, and
    ''' the fields set before the failure keep their new values.
    ''' </summary>
    Private Function InitByDataRow(pRow As DataRow, penuAdressArt As Adresse.EnumAdressArt, ByRef prefstrErrMsg As String) As Boolean
        Dim resbol As Boolean = False

        prefstrErrMsg = ""
        Try

            Me.AdressArt = penuAdressArt
            Me.AdressAnrede = Common.VB.Classes.DataAccess.CStr(pRow("AdressAnrede"))
            Me.BriefAnsprech = Common.VB.Classes.DataAccess.CStr(pRow("BriefAnsprech"))
            Me.KundenNr = Common.VB.Classes.DataAccess.CStr(pRow("KundenNr"))
            Me.Name1 = Common.VB.Classes.DataAccess.CStr(pRow("Name1"))
            Me.Name2 = Common.VB.Classes.DataAccess.CStr(pRow("Name2"))
            Me.Name3 = Common.VB.Classes.DataAccess.CStr(pRow("Name3"))
            Me.Name4 = Common.VB.Classes.DataAccess.CStr(pRow("Name4"))
            Me.Straße = Common.VB.Classes.DataAccess.CStr(pRow("Straße"))
            Me.Postfach = Common.VB.Classes.DataAccess.CStr(pRow("Postfach"))
            Me.NKZ = Common.VB.Classes.DataAccess.CStr(pRow("NKZ"))
            Me.PLZ1 = Common.VB.Classes.DataAccess.CStr(pRow("PLZ1"))
            Me.PLZ2 = Common.VB.Classes.DataAccess.CStr(pRow("PLZ2"))
            ' RecordNr is the only numeric column and is converted with DataAccess.CInt rather
            ' than CStr.
            Me.RecordNr = Common.VB.Classes.DataAccess.CInt(pRow("RecordNr"))
            Me.Ort = Common.VB.Classes.DataAccess.CStr(pRow("Ort"))
            Me.Telefon1 = Common.VB.Classes.DataAccess.CStr(pRow("Telefon1"))
            Me.Telefon2 = Common.VB.Classes.DataAccess.CStr(pRow("Telefon2"))
            Me.Telefax = Common.VB.Classes.DataAccess.CStr(pRow("Telefax"))
            Me.Branche = Common.VB.Classes.DataAccess.CStr(pRow("Branche"))
            Me.Notizen = Common.VB.Classes.DataAccess.CStr(pRow("Notizen"))

            resbol = True
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try


        Return resbol
    End Function

    ''' <summary>
    ''' Loads the record whose KundenNr matches, in the table for penuAdressArt. If several rows
    ''' match, only the first is used. On True every field reflects that row; on False the object is
    ''' cleared.
    ''' </summary>
    Public Function ReadFromDB(pDA As Common.VB.Classes.DataAccess, penuAdressArt As Adresse.EnumAdressArt, pstrKundenNr As String, ByRef prefstrErrMsg As String) As Boolean
        Dim resbol As Boolean = False

        prefstrErrMsg = ""
        Try
            ' Clearing first means fields from a previous record cannot survive into this one.
            Clear()

            ' ermittle Query-String
            Dim sqlstr = GetSQLReadString(pDA, penuAdressArt)
            ' KundenNr is passed as a parameter through the dictionary rather than written into
            ' the SQL text.
            sqlstr += " Where KundenNr=@KundenNr"
            Dim params As New Dictionary(Of String, Object)
            params.Add("KundenNr", pstrKundenNr)
            Dim ds = pDA.DBSelectDS(Adresse.GetDBName(penuAdressArt), sqlstr, params)
            If ds.Tables(0).Rows.Count <= 0 Then
                ' When nothing matches, the method returns False with an empty message, which sets
                ' a missing record apart from an error, since errors always carry text.
                Exit Try
            End If

            If Not InitByDataRow(ds.Tables(0).Rows(0), penuAdressArt, prefstrErrMsg) Then
                Exit Try
            End If

            resbol = True
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        Finally
            ' Finally also runs after Exit Try, so every failure path, not found included, ends
            ' with the fields cleared.
            If resbol = False Then
                Clear()
            End If
        End Try

        Return resbol
    End Function

End Class
End Namespace
