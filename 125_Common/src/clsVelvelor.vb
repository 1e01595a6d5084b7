' Looks up, parses and creates address records in the per-type address databases (customers,
' prospects, suppliers, architects, general addresses) through the cdDataBase object in
' VelvelorDB, with the currently selected address held in KDAdresse. Lookup by number, a tolerant
' phone-number search and parsing of a free-text address block fill KDAdresse. AdresseAnlegen then
' stores it as a new row under a number from NaechsteKundenNrFuerBuchstabe. That number comes from
' the first existing record with the same name prefix and is raised until an unused number is
' found. Settings come from ini files under AppSettings.VelvelorPathServer, and VelvelorDB must be
' assigned before any query runs.
Imports System.Web.UI

Public Class clsVelvelor


    Private myCurrentTable As DataTable
    Private myCurrentRow As DataRow

    Private MyWDSuchDBFunc As clsSuchDBFunc
    Private MyWDSucheSonst As clsSuchenSonst

    Private MyFirmennr As String

    Private myVelvelor As cdDataBase
    Private MyKDAdresse As strcAdresse

    Private MyTelBuchAnbindung As Boolean

    ''' <summary>
    ''' Plain string fields for one address. The read paths fill only some of them (GetDatenAdresse
    ''' never sets Name3, Name4, NKZ, Fax or Stadtteil), so unset fields stay Nothing.
    ''' </summary>
    Public Structure strcAdresse
        Dim KdNr As String
        Dim KdArt As String
        Dim Name1 As String
        Dim Name2 As String
        Dim Name3 As String
        Dim Name4 As String
        Dim Strasse As String
        Dim PLZ As String
        Dim Ort As String
        Dim NKZ As String
        Dim Telefon As String
        Dim Telefon2 As String
        Dim Fax As String
        Dim Stadtteil As String
        Dim Mobil1 As String
        Dim Mobil2 As String
    End Structure

    ''' <summary>
    ''' NaechsteKundenNr builds its ini path from VelvelorDB.FirmenNr, not from this property.
    ''' </summary>
    Property FirmenNr() As String
        Get
            Return Me.MyFirmennr
        End Get
        Set(ByVal Value As String)
            Me.MyFirmennr = Value
        End Set
    End Property

    Property VelvelorDB() As cdDataBase
        Get
            Return myVelvelor
        End Get
        Set(ByVal Value As cdDataBase)
            myVelvelor = Value
        End Set
    End Property

    ''' <summary>
    ''' Current address shared by the methods: GetDatenAdresse and AdresseNeuSetzen replace it, and
    ''' AdresseAnlegen reads it and then replaces it. Because it is a Structure, the getter returns
    ''' a copy, so changes must be made by assigning a whole structure.
    ''' </summary>
    Property KDAdresse() As strcAdresse
        Get
            Return MyKDAdresse
        End Get
        Set(ByVal Value As strcAdresse)
            MyKDAdresse = Value
        End Set
    End Property

    Property WDSucheDBFunc() As clsSuchDBFunc
        Get
            Return MyWDSuchDBFunc
        End Get
        Set(ByVal Value As clsSuchDBFunc)
            MyWDSuchDBFunc = Value
        End Set
    End Property

    Property WDSucheSonst() As clsSuchenSonst
        Get
            Return MyWDSucheSonst
        End Get
        Set(ByVal Value As clsSuchenSonst)
            MyWDSucheSonst = Value
        End Set
    End Property

    Property TelBuchAnbindung As Boolean
        Get
            Return MyTelBuchAnbindung
        End Get
        Set(value As Boolean)
            MyTelBuchAnbindung = value
        End Set
    End Property
    ''' <summary>
    ''' With Editierbar True the result becomes the database object's current edit table, which
    ''' UpdateCurrentEditTable and closeCurrentEditTable later act on; otherwise a plain table is
    ''' returned. All columns are selected. On any exception a message box is shown and Nothing is
    ''' returned, so callers must expect Nothing.
    ''' </summary>
    Public Function LeseDatenAusDB_AlleFelder(ByVal DBName As cdDataBase.eDB, _
          ByVal dbTabelle As String, _
          ByVal Bedingung As String, _
          ByVal Editierbar As Boolean) As DataTable

        Dim TmpTable As DataTable = Nothing
        Dim data As DataTable = New DataTable

        Try
            If Editierbar Then
                data = VelvelorDB.createTableAsCurrentEditTable(DBName, dbTabelle, "*", Bedingung, "")
            Else
                data = VelvelorDB.createDataTable(DBName, dbTabelle, "*", Bedingung, "")
            End If

            TmpTable = data
        Catch ex As System.Exception
            MessageBox.Show("Fehler: " & ex.Message & " in: clsVelvelor.LeseDatenAusDB_AlleFelder", "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return TmpTable

    End Function

    ''' <summary>
    ''' The first character of strKDNr is the address type and the rest is the number, e.g.
    ''' "K0001234" queries the customer database with KundenNr = '0001234' and sets KdArt "K". The
    ''' string must have at least one character, or Remove throws.
    ''' </summary>
    Public Sub GetDatenAdresse(ByVal strKDNr As String)
        Dim strKDArt As String
        Dim tmpStr As String
        Dim tmpWhereStr As String
        Dim pAddressTable As New DataTable
        Dim AdrRow As DataRow


        tmpStr = strKDNr.Remove(0, 1)
        tmpWhereStr = "WHERE KundenNr = '" + tmpStr.Replace("'", "''") + "'"

        strKDArt = strKDNr.Substring(0, 1)

        Select Case strKDArt
            Case "L"
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Lieferanten, "Adressen", tmpWhereStr, Editierbar:=False)
            Case "K"
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", tmpWhereStr, Editierbar:=False)
            Case "I"
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", tmpWhereStr, Editierbar:=False)
            Case "A"
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Architekten, "Adressen", tmpWhereStr, Editierbar:=False)
            Case "S"
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Adressen, "Adressen", tmpWhereStr, Editierbar:=False)
            ' Any unrecognised type letter falls back to the customer database.
            Case Else
                pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", tmpWhereStr, Editierbar:=False)
        End Select


        If Not pAddressTable Is Nothing Then
            If pAddressTable.Rows.Count = 0 Then
                MsgBox("Keine Adressdaten gefunden", MsgBoxStyle.OkOnly, Me.ToString)
            Else
                Dim objAdresse As New strcAdresse
                ' Each row overwrites KDAdresse, so if several rows match, the last one remains
                ' selected.
                For Each AdrRow In pAddressTable.Rows
                    objAdresse = New strcAdresse()
                    objAdresse.KdNr = AdrRow("Kundennr").ToString()
                    objAdresse.KdArt = strKDArt
                    objAdresse.Name1 = AdrRow("Name1").ToString()
                    objAdresse.Name2 = AdrRow("Name2").ToString()
                    objAdresse.Ort = AdrRow("Ort").ToString
                    objAdresse.PLZ = AdrRow("PLZ1").ToString
                    objAdresse.Strasse = AdrRow("Straße").ToString
                    objAdresse.Telefon = AdrRow("Telefon1").ToString
                    objAdresse.Telefon2 = AdrRow("Telefon2").ToString
                    objAdresse.Mobil1 = AdrRow("Mobil1").ToString
                    objAdresse.Mobil2 = AdrRow("Mobil2").ToString

                    KDAdresse = objAdresse
                Next
            End If
        Else
            MsgBox("Keine Tabelle Adressen")
        End If

    End Sub
    ''' <summary>
    ''' Searches the given type's address table for a phone number contained in any of the four
    ''' phone fields. The search is retried with a shorter number when nothing is found.
    ''' </summary>
    Public Function GetDatenTelNr(ByVal pstrTelNr As String, ByVal pstrAdrArt As String) As DataTable
        Dim strKDArt As String
        Dim tmpTel As String
        Dim tmpWhereStr As String
        Dim pAddressTable As New DataTable
        Dim returnAddressTable As New DataTable

        strKDArt = ""
        ' The first character is dropped and the rest is wrapped in "*" wildcards, so pstrTelNr
        ' must not be empty. For example, "X0301234567" becomes "*0301234567*".
        pstrTelNr = pstrTelNr.Remove(0, 1)
        pstrTelNr = "*" + pstrTelNr + "*"

        ' Up to three attempts, each one dropping the last digit: "*0301234567*", then
        ' "*030123456*", then "*03012345*".
        For x As Integer = 1 To 3
            ' Once the pattern is three characters or fewer (e.g. "*1*"), no query runs for that
            ' attempt.
            If pstrTelNr.Length > 3 Then
                tmpTel = pstrTelNr.Replace("'", "''")
                tmpWhereStr = "WHERE " + SearchStringTolerant("Telefon1") + " LIKE '" + tmpTel + "' or " + SearchStringTolerant("Telefon2") + " like '" + tmpTel + "' or " + SearchStringTolerant("Mobil1") + " like '" + tmpTel + "' or " + SearchStringTolerant("Mobil2") + " like '" + tmpTel + "'"

                ' For a type other than K, I, L, A or S, no query runs. The empty table from the
                ' declaration is kept, the loop goes on shortening, and an empty table is
                ' returned.
                Select Case pstrAdrArt
                    Case "K"
                        pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", tmpWhereStr, Editierbar:=False)
                    Case "I"
                        pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", tmpWhereStr, Editierbar:=False)
                        strKDArt = "I"
                    Case "L"
                        pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Lieferanten, "Adressen", tmpWhereStr, Editierbar:=False)
                        strKDArt = "L"
                    Case "A"
                        pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Architekten, "Adressen", tmpWhereStr, Editierbar:=False)
                        strKDArt = "A"
                    Case "S"
                        pAddressTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Adressen, "Adressen", tmpWhereStr, Editierbar:=False)
                        strKDArt = "S"

                End Select
                ' If the query failed and returned Nothing, Rows throws here. The exception is
                ' swallowed, and the next, shorter attempt runs.
                Try
                    If pAddressTable.Rows.Count > 0 Then Exit For
                Catch ex As System.Exception

                End Try

                pstrTelNr = pstrTelNr.Substring(0, pstrTelNr.Length - 2) + "*"
            End If
        Next


        ' Returns the table of the last query run, which may be empty or Nothing.
        Return pAddressTable

    End Function

    ''' <summary>
    ''' Wraps a column in nested REPLACE calls that strip spaces, parentheses, hyphens and slashes.
    ''' "Telefon1" becomes REPLACE(REPLACE(REPLACE(REPLACE(REPLACE([Telefon1], ' ', ''), '(', ''),
    ''' ')', ''), '-', ''), '/', ''), so a stored "030 / 12-34" compares as "0301234".
    ''' </summary>
    Private Function SearchStringTolerant(ByVal Feldname As String) As String
        Dim strFeldAusdruck As String


        strFeldAusdruck = "REPLACE([" + Feldname + "], ' ', '')"
        strFeldAusdruck = "REPLACE(" + strFeldAusdruck + ", '(', '')"
        strFeldAusdruck = "REPLACE(" + strFeldAusdruck + ", ')', '')"
        strFeldAusdruck = "REPLACE(" + strFeldAusdruck + ", '-', '')"
        strFeldAusdruck = "REPLACE(" + strFeldAusdruck + ", '/', '')"


        Return strFeldAusdruck
    End Function
    ''' <summary>
    ''' Stores KDAdresse as a new customer or prospect record under a newly chosen number, then
    ''' reloads KDAdresse with what was stored.
    ''' </summary>
    Public Sub AdresseAnlegen(ByVal pstrKDArt As String)
        Dim WherestrichVelvelor As String
        Dim strKDNr As String
        Dim pRow As DataRow
        Dim pAdresseTable As New DataTable
        Dim strAdresse As New strcAdresse
        Dim nameISCH As Boolean

        Try

            ' VB string comparison treats Nothing as "", so an address without a number (e.g. one
            ' built by AdresseNeuSetzen) takes the new-record branch.
            If Not Me.KDAdresse.KdNr = "" Then
                'Update einer Adresse
                WherestrichVelvelor = "WHERE KundenNr = '" & Me.KDAdresse.KdNr.Replace("'", "''") & "'"
                Select Case pstrKDArt
                    Case "K"
                        pAdresseTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", WherestrichVelvelor, Editierbar:=True)
                    Case "I"
                        pAdresseTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", WherestrichVelvelor, Editierbar:=True)
                End Select
            Else
                ' Runs before the number is chosen, because it decides whether names starting with
                ' S are grouped as SCH, ST and S or as plain S.
                nameISCH = DBVorbesetzungErweitert(pstrKDArt)
                Select Case pstrKDArt
                    Case "K"
                        ' An empty condition loads the whole table as the edit table, so the new
                        ' row can be appended and written back.
                        pAdresseTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", "", Editierbar:=True)
                    Case "I"
                        pAdresseTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", "", Editierbar:=True)
                    ' For any other type no table is loaded. NaechsteKundenNrFuerBuchstabe then
                    ' returns "" for that type, so no row is added.
                    Case Else
                        MsgBox("Bitte wählen Sie erst eine Adresse aus der Telefonbuchsuche oder der Velvelor-Datenbank aus")
                End Select
                strKDNr = NaechsteKundenNrFuerBuchstabe(KDAdresse.Name1, nameISCH, pstrKDArt)
                If strKDNr.Length > 0 Then
                    pRow = pAdresseTable.NewRow
                    pRow("Kundennr") = strKDNr
                    ' Name1 is cut to its first 39 characters, e.g. a 45-character name is stored
                    ' as its first 39.
                    If KDAdresse.Name1.Length > 39 Then
                        pRow("Name1") = KDAdresse.Name1.Substring(0, 39)
                    Else
                        pRow("Name1") = KDAdresse.Name1.ToString
                    End If
                    pRow("Ort") = KDAdresse.Ort
                    pRow("Strasse") = KDAdresse.Strasse
                    pRow("PLZ1") = KDAdresse.PLZ
                    pRow("Telefon1") = KDAdresse.Telefon
                    pAdresseTable.Rows.Add(pRow)
                    ' The write-back must come before the close, since both act on the current
                    ' edit table opened above.
                    VelvelorDB.UpdateCurrentEditTable()
                    VelvelorDB.closeCurrentEditTable()
                    ' KDAdresse is replaced by a fresh structure holding only the stored fields
                    ' and the new number, so Name2, Telefon2 and the mobile fields are cleared.
                    strAdresse.KdArt = pstrKDArt
                    strAdresse.KdNr = strKDNr
                    strAdresse.Name1 = KDAdresse.Name1
                    strAdresse.Ort = KDAdresse.Ort
                    strAdresse.PLZ = KDAdresse.PLZ
                    strAdresse.Strasse = KDAdresse.Strasse
                    strAdresse.Telefon = KDAdresse.Telefon
                    KDAdresse = strAdresse
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("Fehler: " & ex.Message & " in: clsVelvelor.AdresseAnlegen", "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when names starting with S should be split into the SCH, ST and S groups for
    ''' numbering.
    ''' </summary>
    Public Function DBVorbesetzungErweitert(ByVal strKdArt As String) As Boolean
        Dim tmpBoo As Boolean
        Dim tmpTable As New DataTable
        Dim strNummer As String
        Dim schNummer As String
        Dim stNummer As String
        Try
            ' If the key is missing, ReadIni returns "" and CBool throws; the handler below then
            ' shows a message and returns False.
            tmpBoo = CBool(ReadIni(AppSettings.VelvelorPathServer & "Daten\konfig.ini", "Adressverwaltung", "NaechsteNummer"))
            If tmpBoo Then
                Select Case strKdArt
                    Case "K"
                        ' In this mode, grouping is on when rows exist whose Name1 is exactly
                        ' "SCH" or "ST". For a type other than K or I, the table stays empty and
                        ' the result is False.
                        tmpTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", "WHERE Name1='SCH' OR Name1='ST'", Editierbar:=False)
                    Case "I"
                        tmpTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", "WHERE Name1='SCH' OR Name1='ST'", Editierbar:=False)
                End Select
                If tmpTable.Rows.Count = 0 Then
                    DBVorbesetzungErweitert = False
                Else
                    DBVorbesetzungErweitert = True
                End If
            Else
                ' Without that setting, the groups count as separate when their next numbers
                ' differ, e.g. S giving "0001005" and SCH giving "0003002" yields True.
                strNummer = NaechsteKundenNrFuerBuchstabe("S", True, strKdArt)
                schNummer = NaechsteKundenNrFuerBuchstabe("SCH", True, strKdArt)
                stNummer = NaechsteKundenNrFuerBuchstabe("ST", True, strKdArt)
                If strNummer <> schNummer Or strNummer <> stNummer Then
                    DBVorbesetzungErweitert = True
                Else
                    DBVorbesetzungErweitert = False
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("Fehler: " & ex.Message & " in: clsVelvelor.DBVorbesetzungErweitert", "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DBVorbesetzungErweitert = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of Key in section Application of an ini file, or "" when the file, section
    ''' or key is absent or reading fails.
    ''' </summary>
    Private Function ReadIni(ByVal FileName As String, ByVal Application As String, ByVal Key As String) As String
        Dim SR As System.IO.StreamReader
        Dim strLine As String
        ReadIni = ""
        Try
            SR = New System.IO.StreamReader(FileName)
            strLine = SR.ReadLine
            While Not strLine Is Nothing
                ' The header must match the whole line, ignoring case but not spaces:
                ' "[ADRESSVERWALTUNG]" matches, " [Adressverwaltung]" does not.
                If strLine.ToUpper = "[" & Application.ToUpper & "]" Then
                    ' Wir sind am richtigen Abschnitt
                    strLine = SR.ReadLine
                    ' This inner loop does not stop at the next section header, so a matching key
                    ' further down the file is also returned.
                    While Not strLine Is Nothing
                        ' The line must start with the key and "=" (ignoring case) and have at
                        ' least one character after it. "NaechsteNummer=1" yields "1", while
                        ' "NaechsteNummer=" yields "".
                        If strLine.Length > Key.Length + 1 AndAlso strLine.Substring(0, Key.Length + 1).ToUpper = Key.ToUpper & "=" Then
                            ' Wir haben den gesuchten Schlüssel an der ersten Stelle gefunden:
                            ' --> (Teil nach dem =-Zeichen zurückliefern)
                            ReadIni = strLine.Substring(strLine.IndexOf("=") + 1)
                            Exit While
                        End If
                        strLine = SR.ReadLine
                    End While
                    Exit While
                Else
                    strLine = SR.ReadLine
                End If
            End While
            SR.Close()
        Catch ex As System.IO.FileNotFoundException
        Catch ex As System.Exception
        End Try
    End Function
    Public Function NaechsteKundenNrFuerBuchstabe(ByVal pstrName As String, ByVal ErweiterteVorbesetzung As Boolean, ByVal pstrKdArt As String) As String
        Dim pTable As New DataTable
        Dim strWhere As String
        Dim strRueckgabe As String
        Dim strNummer As String
        Dim bolNummer As Boolean
        Dim strAnfang As String
        Dim pRow As DataRow


        strRueckgabe = ""
        Try
            If pstrName <> "" Then
                pstrName = pstrName.ToUpper
                ' The prefix is the first letter, except in extended mode, where S names become
                ' "SCH", "ST" or "S": "Schmidt" gives "SCH", "Stein" gives "ST" and "Sauer" gives
                ' "S"; without extended mode all three give "S".
                If Microsoft.VisualBasic.Left(pstrName, 1) = "S" Then
                    If ErweiterteVorbesetzung Then
                        If Microsoft.VisualBasic.Left(pstrName, 3) = "SCH" Then
                            pstrName = "SCH"
                        ElseIf Microsoft.VisualBasic.Left(pstrName, 2) = "ST" Then
                            pstrName = "ST"
                        Else
                            pstrName = "S"
                        End If
                    Else
                        pstrName = Microsoft.VisualBasic.Left(pstrName, 1)
                    End If
                Else
                    pstrName = Microsoft.VisualBasic.Left(pstrName, 1)
                End If

                strWhere = "where "
                strNummer = ReadIni(AppSettings.VelvelorPathServer & "Daten\konfig.ini", "Adressverwaltung", "NaechsteNummer")
                ' Only a numeric ini value can switch on the marker mode: "1" turns it on, while
                ' "0", a missing key or non-numeric text turn it off.
                If IsNumeric(strNummer) Then bolNummer = CBool(strNummer) Else bolNummer = False
                If Not bolNummer Then
                    ' Vowels and their umlauts share one group, so "A" also matches names starting
                    ' with "Ä". Umlaut prefixes are reset to the base letter so the comparison
                    ' below uses the base letter.
                    Select Case pstrName
                        Case "A"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'Ä*'"
                        Case "O"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'Ö*'"
                        Case "U"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'Ü*'"
                        Case "Ä"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'A*'"
                            pstrName = "A"
                        Case "Ö"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'O*'"
                            pstrName = "O"
                        Case "Ü"
                            strWhere = strWhere & "Name1 LIKE '" & pstrName & "*' OR Name1 LIKE 'U*'"
                            pstrName = "U"

                        Case Else
                            strWhere = strWhere & "Name1 LIKE '" & pstrName.Replace("'", "''") & "*'"
                    End Select
                Else
                    ' In marker mode, only the row whose Name1 equals the prefix itself is
                    ' searched for.
                    strWhere = strWhere & "Name1 = '" & pstrName.Replace("'", "''") & "'"
                End If
                Select Case pstrKdArt
                    Case "K"
                        pTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", strWhere, Editierbar:=False)
                    Case "I"
                        pTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", strWhere, Editierbar:=False)
                End Select
                ' Only the first returned row is used, and its number is where probing for a free
                ' number starts.
                If pTable.Rows.Count > 0 Then
                    pRow = pTable.Rows(0)
                    ' Umlaut initials map to their base letter; otherwise as many characters as
                    ' the prefix has are compared, e.g. three for "SCH".
                    Select Case Microsoft.VisualBasic.Left(pRow("Name1").ToString.ToUpper, 1)
                        Case "Ä"
                            strAnfang = "A"
                        Case "Ö"
                            strAnfang = "O"
                        Case "Ü"
                            strAnfang = "U"
                        Case Else
                            strAnfang = Microsoft.VisualBasic.Left(pRow("Name1").ToString.ToUpper, Len(pstrName))
                    End Select

                    If strAnfang = pstrName Then
                        ' Example: prefix "SCH", first row "Schulz" with Kundennr "0004711", and
                        ' 4711 and 4712 taken, so NaechsteKundenNr returns 4713 and the result is
                        ' "0004713".
                        strRueckgabe = Format(NaechsteKundenNr(CLng(pRow("Kundennr")), pstrKdArt), "0000000")
                    End If
                End If
                pTable.Clear()
            End If
            ' A result of "0000000" is reported as no number.
            If strRueckgabe = "0000000" Then strRueckgabe = ""

        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try
        Return strRueckgabe
    End Function
    Public Function NaechsteKundenNr(ByVal Start As Long, ByVal pstrKdArt As String) As Long
        Dim strWert As String
        Dim tmpTable As New DataTable

        strWert = ""
        ' With Start 0, the starting point is read from the company's ini file, using the key
        ' KundenNr for customers or InteressentenNr for prospects.
        If Start = 0 Then
            'Suchanfang Lesen aus Ini-Datei
            Select Case pstrKdArt
                Case "K"
                    strWert = ReadIni(AppSettings.VelvelorPathServer & "Daten\konfig" & VelvelorDB.FirmenNr & ".ini", "FreieKundenNrSucheAb", "KundenNr")
                Case "I"
                    strWert = ReadIni(AppSettings.VelvelorPathServer & "Daten\konfig" & VelvelorDB.FirmenNr & ".ini", "FreieKundenNrSucheAb", "InteressentenNr")
            End Select

            ' An empty value leaves 0, which becomes 1 below; a non-numeric value makes CLng
            ' throw.
            If Len(strWert) = 0 Then Start = 0 Else Start = CLng(strWert)
        End If
        If Start = 0 Then
            Start = 1
        End If
        ' Probes one number per query, e.g. Start 4711 with 4711 and 4712 present ends at 4713.
        ' For any other type no query runs, so Start is returned unchanged; a failed query
        ' returning Nothing makes Rows throw.
        Do
            Select Case pstrKdArt
                Case "K"
                    tmpTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Kunden, "Adressen", "WHERE KundenNr= " & Format(Start, "0000000") & " ORDER BY KundenNr", Editierbar:=False)
                Case "I"
                    tmpTable = LeseDatenAusDB_AlleFelder(cdDataBase.eDB.Interessenten, "Adressen", "WHERE KundenNr= " & Format(Start, "0000000") & " ORDER BY KundenNr", Editierbar:=False)
            End Select

            If tmpTable.Rows.Count = 0 Then
                Exit Do
            End If
            Start = Start + 1
        Loop
        tmpTable.Clear()
        NaechsteKundenNr = Start
    End Function

    Public Sub AdresseNeuSetzen(ByVal pstrAdresse As String, ByVal pstrTelnr As String)
        Dim tmpAdresse As New strcAdresse

        Dim y As Integer
        Dim aZeile() As String
        Dim aWert As String
        ' Cleared first, so an empty pstrAdresse leaves an empty address.
        Me.KDAdresse = Nothing
        If Len(pstrAdresse) > 0 Then
            aZeile = pstrAdresse.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
            y = 1
            For Each aWert In aZeile
                Select Case y
                    Case 1
                        tmpAdresse.Name1 = aWert
                    Case 2
                        If IsNumeric(aWert.Substring(0, 5)) Then
                            tmpAdresse.PLZ = aWert.Substring(0, 5)
                            ' Ort is taken from the first space on and keeps that space: "12345
                            ' Berlin" gives PLZ "12345" and Ort " Berlin".
                            tmpAdresse.Ort = aWert.Substring(aWert.IndexOf(" "))
                        Else
                            tmpAdresse.Strasse = aWert
                        End If
                    Case 3
                        tmpAdresse.PLZ = aWert.Substring(0, 5)
                        tmpAdresse.Ort = aWert.Substring(aWert.IndexOf(" "))
                End Select
                y = y + 1
            Next
            ' pstrTelnr must not be Nothing; an empty string leaves Telefon unset.
            If pstrTelnr.Length > 0 Then tmpAdresse.Telefon = pstrTelnr
            Me.KDAdresse = tmpAdresse
        End If

    End Sub

End Class
