' Holds one address record of a given kind (customer, prospect, supplier, architect, other or
' manual) and builds display text from it: the reversed name, the postal address block and a
' letter salutation. The shared helpers map each kind to a one-letter code, a database name for
' DataAccess and a document folder name. ReadFromDB and GetAdressenListe build one SELECT through
' GetSQLReadString and fill instances through InitByDataRow, so the column list and the row reads
' must name the same columns. Clear gives every string field an empty value, so the formatting
' members start from empty strings, not Nothing.
Imports System.Data

Namespace Classes.DataClasses
    Public Class Adresse
        Public Const TABLENAME As String = "Adressen"
        ''' <summary>
        ''' One-letter codes for the kinds, used by GetAdressArt and GetAdressKuerzel in both
        ''' directions; any other letter falls back to the manual kind.
        ''' </summary>
        Public Const KZLMANUE = "M"
        Public Const KZLKUNDE = "K"
        Public Const KZLINTER = "I"
        Public Const KZLLIEFE = "L"
        Public Const KZLARCHI = "A"
        Public Const KZLSONST = "S"

        Public Enum EnumAdressArt
            Manuell = 0
            Kunde = 1
            Interessent = 2
            Lieferant = 3
            Architekt = 4
            Sonstige = 5
        End Enum

        Public Property AdressArt As EnumAdressArt
        ''' <summary>
        ''' Derived from AdressArt on each read, so it cannot get out of step with the kind.
        ''' </summary>
        Public ReadOnly Property AdressKuerzel As String
            Get
                Return GetAdressKuerzel(AdressArt)
            End Get
        End Property

        ''' <summary>
        ''' Turns "Surname, Forename" into "Forename Surname" by splitting at the first comma. For
        ''' "Müller, Hans" the comma is at position 7, so the surname is "Müller", the forename
        ''' "Hans" and the result "Hans Müller". Without a comma, Name1 is returned trimmed; with
        ''' nothing after the comma ("Müller,") the leading space is trimmed away, giving "Müller".
        ''' </summary>
        Public ReadOnly Property Name1VornameVorNachname As String
            Get
                Dim intPosErstesKomma As Integer
                Dim strResult As String
                Dim strName1 As String
                Dim strNachname As String
                Dim strVorname As String

                strName1 = If(Name1, "")

                intPosErstesKomma = InStr(strName1, ",")
                If intPosErstesKomma > 0 Then
                    strNachname = Trim(Left(strName1, intPosErstesKomma - 1))
                    strVorname = Trim(Mid(strName1, intPosErstesKomma + 1))

                    strName1 = strVorname + " " + strNachname
                End If

                strResult = Trim(strName1)

                Return strResult
            End Get
        End Property

        ''' <summary>
        ''' The salutation depends on BriefAnsprech first, then on AdressAnrede and Name1; see
        ''' GetBriefAnredezeile.
        ''' </summary>
        Public ReadOnly Property BriefAnredezeile As String
            Get
                Dim strResult As String

                strResult = GetBriefAnredezeile(BriefAnsprech, AdressAnrede, Name1)

                Return strResult
            End Get
        End Property

        Public Property AdressAnrede As String
        Public Property BriefAnsprech As String
        Public Property KundenNr As String
        Public Property Name1 As String
        Public Property Name2 As String
        Public Property Name3 As String
        Public Property Name4 As String
        Public Property Straße As String
        ''' <summary>
        ''' The PO-box postcode PLZ2 is used only when the street is empty, a PO box is set and PLZ2
        ''' is filled; otherwise PLZ1. This matches StraßeOderPostfach, so the street line and
        ''' postcode agree.
        ''' </summary>
        Public ReadOnly Property PLZ As String
            Get
                Dim strResult As String

                strResult = If(String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach) And Not String.IsNullOrEmpty(PLZ2), PLZ2, PLZ1)

                Return strResult
            End Get
        End Property

        Public ReadOnly Property StraßeOderPostfach As String
            Get
                Dim strResult As String

                ' A street, when present, wins over the PO box; with both empty the result is the
                ' empty street.
                strResult = If(String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach), "Postfach " + Postfach, Straße)

                Return strResult
            End Get
        End Property

        Public Property Postfach As String
        Public Property NKZ As String
        Public Property PLZ1 As String
        Public Property PLZ2 As String
        Public Property RecordNr As Integer
        Public Property Ort As String
        Public Property Telefon1 As String
        Public Property Telefon2 As String
        Public Property Telefax As String
        Public Property Branche As String
        Public Property Notizen As String

        ''' <summary>
        ''' Calling Clear here means every string property starts as an empty string.
        ''' </summary>
        Public Sub New()
            Clear()
        End Sub

        ''' <summary>
        ''' Writes the backing fields directly, resetting the kind to Manuell and RecordNr to 0.
        ''' ReadFromDB calls it before and after a failed read.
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
        ''' Copies every backing field from pSource into this instance, including the kind and
        ''' RecordNr.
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
        ''' Expects a non-Nothing code, since ToUpper is called on it. Matching is done on the
        ''' upper-case form, so "k" gives Kunde; "M" and any unknown code give Manuell.
        ''' </summary>
        Public Shared Function GetAdressArt(pstrAdressKuerzel As String) As EnumAdressArt
            Dim intResult As EnumAdressArt = EnumAdressArt.Manuell
            Dim strAdressKuerzel As String

            strAdressKuerzel = pstrAdressKuerzel.ToUpper()
            Select Case strAdressKuerzel
                Case KZLKUNDE
                    intResult = EnumAdressArt.Kunde
                Case KZLINTER
                    intResult = EnumAdressArt.Interessent
                Case KZLLIEFE
                    intResult = EnumAdressArt.Lieferant
                Case KZLARCHI
                    intResult = EnumAdressArt.Architekt
                Case KZLSONST
                    intResult = EnumAdressArt.Sonstige
                Case Else
                    intResult = EnumAdressArt.Manuell
            End Select

            Return intResult
        End Function

        ''' <summary>
        ''' Inverse of GetAdressArt; an out-of-range enum value gives "M".
        ''' </summary>
        Public Shared Function GetAdressKuerzel(penuAdressArt As EnumAdressArt) As String
            Dim strResult As String
            Dim strKuerzel As String

            strKuerzel = KZLMANUE
            Select Case penuAdressArt
                Case Adresse.EnumAdressArt.Kunde
                    strKuerzel = KZLKUNDE
                Case Adresse.EnumAdressArt.Interessent
                    strKuerzel = KZLINTER
                Case Adresse.EnumAdressArt.Lieferant
                    strKuerzel = KZLLIEFE
                Case Adresse.EnumAdressArt.Architekt
                    strKuerzel = KZLARCHI
                Case Adresse.EnumAdressArt.Sonstige
                    strKuerzel = KZLSONST
                Case Else
                    strKuerzel = KZLMANUE
            End Select

            strResult = strKuerzel

            Return strResult
        End Function

        ''' <summary>
        ''' Returns every record of one kind, sorted by KundenNr. On any failure, whether an
        ''' exception or a row that InitByDataRow cannot read, prefstrErrMsg carries the message and
        ''' the result is an empty list, not a partial one, because objResult is replaced only after
        ''' all rows were read.
        ''' </summary>
        Public Shared Function GetAdressenListe(pDA As Common.Classes.DataAccess, penuAdressArt As EnumAdressArt, ByRef prefstrErrMsg As String) As List(Of Adresse)
            Dim objResult As List(Of Adresse) = New List(Of Adresse)
            Dim strSQL As String
            Dim dstData As DataSet
            Dim lstAdressen As List(Of Adresse)

            prefstrErrMsg = ""
            Try
                strSQL = GetSQLReadString(pDA, penuAdressArt) & " Order By KundenNr"
                dstData = pDA.DBSelectDS(GetDBName(penuAdressArt), strSQL, Nothing)

                lstAdressen = New List(Of Adresse)
                For Each row As DataRow In dstData.Tables(0).Rows
                    Dim objAdresse As Adresse

                    objAdresse = New Adresse
                    ' Exit Try leaves objResult as the empty list created above, and the message
                    ' set by InitByDataRow is passed back to the caller.
                    If objAdresse.InitByDataRow(row, penuAdressArt, prefstrErrMsg) = False Then Exit Try
                    lstAdressen.Add(objAdresse)
                Next

                objResult = lstAdressen
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try

            Return objResult
        End Function

        ''' <summary>
        ''' Builds a block of lines, each ending in vbNewLine, and skips empty parts: salutation,
        ''' reversed name, Name2 to Name4, PO box or street, then the country/postcode/town line.
        ''' </summary>
        Public Function GetAnschrift() As String
            Dim strResult As String
            Dim strNKZLinie As String
            Dim intIndex As Integer
            Dim strAnschriftenZeilen As String

            strNKZLinie = ""
            intIndex = 0
            strAnschriftenZeilen = ""

            If Not String.IsNullOrEmpty(AdressAnrede) Then
                strAnschriftenZeilen &= AdressAnrede & vbNewLine
            End If

            If Not String.IsNullOrEmpty(Name1VornameVorNachname) Then
                strAnschriftenZeilen &= Name1VornameVorNachname & vbNewLine
            End If

            If Not String.IsNullOrEmpty(Name2) Then
                strAnschriftenZeilen &= Name2 & vbNewLine
            End If

            If Not String.IsNullOrEmpty(Name3) Then
                strAnschriftenZeilen &= Name3 & vbNewLine
            End If

            If Not String.IsNullOrEmpty(Name4) Then
                strAnschriftenZeilen &= Name4 & vbNewLine
            End If

            ' Here a set Postfach wins even when a street is present, and the postcode line below
            ' then takes PLZ2 when it is set. StraßeOderPostfach and PLZ use Postfach only when the street is
            ' empty.
            If Not String.IsNullOrEmpty(Postfach) Then
                strAnschriftenZeilen &= "Postfach " & Postfach & vbNewLine
            ElseIf Not String.IsNullOrEmpty(Straße) Then
                strAnschriftenZeilen &= Straße & vbNewLine
            End If

            ' The last line is built as NKZ + "-" + postcode + " " + Ort. With NKZ "D", PLZ1
            ' "12345" and Ort "Berlin" it reads "D-12345 Berlin". Without NKZ it starts at the
            ' postcode, and Trim removes the trailing space when Ort is empty.
            strNKZLinie = ""
            If Not String.IsNullOrEmpty(NKZ) Then
                strNKZLinie &= NKZ & "-"
            End If

            If Not String.IsNullOrEmpty(Postfach) And Not String.IsNullOrEmpty(PLZ2) Then
                strNKZLinie &= PLZ2 & " "
            Else
                strNKZLinie &= PLZ1 & " "
            End If

            If Not String.IsNullOrEmpty(Ort) Then
                strNKZLinie &= Ort
            End If

            If Not String.IsNullOrEmpty(strNKZLinie) Then
                strAnschriftenZeilen &= strNKZLinie.Trim & vbNewLine
            End If

            strResult = strAnschriftenZeilen

            Return strResult
        End Function

        ''' <summary>
        ''' Picks the salutation in order: a BriefAnsprech starting with a man's title, a woman's
        ''' title, "Eheleute" or "Familie"; then any other non-empty BriefAnsprech used verbatim;
        ''' else AdressAnrede with the surname from Name1. All built greetings end in ", ", while
        ''' the verbatim case has no added comma.
        ''' </summary>
        Private Shared Function GetBriefAnredezeile(pstrBriefAnsprech As String, pstrAdressAnrede As String, pstrName1 As String) As String
            Dim strResult As String

            strResult = ""
            Select Case True
                Case Left(pstrBriefAnsprech, 4) = "Herr" Or Left(pstrBriefAnsprech, 3) = "Hr."
                    ' Drops the title and its following space: "Herr Meier" is cut from position 6
                    ' and "Hr. Meier" from position 5, both giving "Sehr geehrter Herr Meier, ".
                    strResult = "Sehr geehrter Herr " & Mid(pstrBriefAnsprech, If(Left(pstrBriefAnsprech, 3) = "Hr.", 5, 6)) & ", "
                Case Left(pstrBriefAnsprech, 4) = "Frau" Or Left(pstrBriefAnsprech, 3) = "Fr."
                    ' The whole BriefAnsprech is kept, so "Frau Schulz" gives "Sehr geehrte Frau
                    ' Schulz, ".
                    strResult = "Sehr geehrte " & pstrBriefAnsprech & ", "
                Case Left(pstrBriefAnsprech, 8) = "Eheleute"
                    strResult = "Sehr geehrte " & pstrBriefAnsprech & ", "
                Case Left(pstrBriefAnsprech, 7) = "Familie"
                    strResult = "Sehr geehrte " & pstrBriefAnsprech & ", "
                Case Len(pstrBriefAnsprech) > 0
                    strResult = pstrBriefAnsprech
                Case Else
                    ' Keeps only the part before the first comma, so "Müller, Hans" with
                    ' AdressAnrede "Herr" gives "Sehr geehrter Herr Müller, ".
                    If InStr(pstrName1, ",") > 0 Then pstrName1 = Left(pstrName1, InStr(pstrName1, ",") - 1)

                    ' AdressAnrede is trimmed before the exact comparisons below; any unmatched
                    ' value gives the generic greeting.
                    pstrAdressAnrede = Trim(pstrAdressAnrede)
                    Select Case True
                        Case pstrAdressAnrede = "Herr" Or pstrAdressAnrede = "Hr."
                            strResult = "Sehr geehrter Herr " & pstrName1 & ", "
                        Case pstrAdressAnrede = "Frau" Or pstrAdressAnrede = "Fr."
                            strResult = "Sehr geehrte Frau " & pstrName1 & ", "
                        Case pstrAdressAnrede = "Eheleute" Or pstrAdressAnrede = "Familie"
                            strResult = "Sehr geehrte " & pstrAdressAnrede & " " & pstrName1 & ", "
                        Case Else
                            strResult = "Sehr geehrte Damen und Herren, "
                    End Select
            End Select

            Return strResult
        End Function

        ''' <summary>
        ''' Name passed to DataAccess for the kind's database; the manual kind has none and gets an
        ''' empty string.
        ''' </summary>
        Public Shared Function GetDBName(penuAdressArt As EnumAdressArt) As String
            Dim strResult As String

            Select Case penuAdressArt
                Case EnumAdressArt.Kunde
                    strResult = "SKunde"
                Case EnumAdressArt.Interessent
                    strResult = "SInter"
                Case EnumAdressArt.Lieferant
                    strResult = "SLiefe"
                Case EnumAdressArt.Architekt
                    strResult = "SArchi"
                Case EnumAdressArt.Sonstige
                    strResult = "SAdres"
                Case Else
                    strResult = ""
            End Select

            Return strResult
        End Function

        ''' <summary>
        ''' Folder name under the documents root; unlike GetDBName, the manual kind gets its own
        ''' folder, "Manuell".
        ''' </summary>
        Public Shared Function GetDokuFolderName(penuAdressArt As EnumAdressArt) As String
            Dim strResult As String
            Dim strFolderName As String

            strFolderName = ""
            Select Case penuAdressArt
                Case EnumAdressArt.Architekt
                    strFolderName = "Architekten"
                Case EnumAdressArt.Interessent
                    strFolderName = "Interessenten"
                Case EnumAdressArt.Kunde
                    strFolderName = "Kunden"
                Case EnumAdressArt.Lieferant
                    strFolderName = "Lieferanten"
                Case EnumAdressArt.Sonstige
                    strFolderName = "Sonstige"
                Case Else
                    strFolderName = "Manuell"
            End Select

            strResult = strFolderName

            Return strResult
        End Function

        ''' <summary>
        ''' For every kind except Manuell the customer number is appended as a subfolder, so Kunde
        ''' with "10001" gives "Kunden\10001", while Manuell gives just "Manuell".
        ''' </summary>
        Public Shared Function GetDokuPathSubDir(pstrKundenNr As String, penuAdressArt As EnumAdressArt) As String
            Dim strResult As String

            strResult = GetDokuFolderName(penuAdressArt)
            If penuAdressArt <> EnumAdressArt.Manuell Then
                strResult = strResult & "\" & pstrKundenNr
            End If

            Return strResult
        End Function

        Public Function GetDokuPathSubDir() As String
            Dim strResult As String

            strResult = GetDokuPathSubDir(KundenNr, AdressArt)

            Return strResult
        End Function

        ''' <summary>
        ''' The selected columns must match those read in InitByDataRow. The table name is resolved
        ''' by DataAccess from the kind's database name and TABLENAME; callers append their own
        ''' Order By or Where.
        ''' </summary>
        Private Shared Function GetSQLReadString(pDA As Common.Classes.DataAccess, penuAdressArt As EnumAdressArt) As String
            Dim strResult As String

            strResult = "SELECT KundenNr, Name1, Name2, Name3, Name4, AdressAnrede, BriefAnsprech, Straße, Postfach, NKZ, PLZ1, PLZ2, RecordNr"
            strResult &= ", Ort, Telefon1, Telefon2, Telefax, Branche, Notizen"
            strResult &= " FROM " & pDA.GetTableName(Adresse.GetDBName(penuAdressArt), Adresse.TABLENAME)

            Return strResult
        End Function

        ''' <summary>
        ''' Sets the properties one by one from the row; if a column is missing or cannot be
        ''' converted, the fields set before it keep their new values and False is returned with the
        ''' message. The callers discard or clear such an instance.
        ''' </summary>
        Private Function InitByDataRow(pRow As DataRow, penuAdressArt As EnumAdressArt, ByRef prefstrErrMsg As String) As Boolean
            Dim boolResult As Boolean

            boolResult = False
            prefstrErrMsg = ""
            Try
                AdressArt = penuAdressArt
                AdressAnrede = Common.Classes.DataAccess.CStr(pRow("AdressAnrede"))
                BriefAnsprech = Common.Classes.DataAccess.CStr(pRow("BriefAnsprech"))
                KundenNr = Common.Classes.DataAccess.CStr(pRow("KundenNr"))
                Name1 = Common.Classes.DataAccess.CStr(pRow("Name1"))
                Name2 = Common.Classes.DataAccess.CStr(pRow("Name2"))
                Name3 = Common.Classes.DataAccess.CStr(pRow("Name3"))
                Name4 = Common.Classes.DataAccess.CStr(pRow("Name4"))
                Straße = Common.Classes.DataAccess.CStr(pRow("Straße"))
                Postfach = Common.Classes.DataAccess.CStr(pRow("Postfach"))
                NKZ = Common.Classes.DataAccess.CStr(pRow("NKZ"))
                PLZ1 = Common.Classes.DataAccess.CStr(pRow("PLZ1"))
                PLZ2 = Common.Classes.DataAccess.CStr(pRow("PLZ2"))
                RecordNr = Common.Classes.DataAccess.CInt(pRow("RecordNr"))
                Ort = Common.Classes.DataAccess.CStr(pRow("Ort"))
                Telefon1 = Common.Classes.DataAccess.CStr(pRow("Telefon1"))
                Telefon2 = Common.Classes.DataAccess.CStr(pRow("Telefon2"))
                Telefax = Common.Classes.DataAccess.CStr(pRow("Telefax"))
                Branche = Common.Classes.DataAccess.CStr(pRow("Branche"))
                Notizen = Common.Classes.DataAccess.CStr(pRow("Notizen"))

                boolResult = True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try

            Return boolResult
        End Function

        ''' <summary>
        ''' Loads the record with the given customer number for the given kind. With no matching row
        ''' the result is False and prefstrErrMsg stays empty, so callers can tell "not found" from
        ''' an error by the message. On every failure path the Finally block clears the instance, so
        ''' it is either fully loaded or empty.
        ''' </summary>
        Public Function ReadFromDB(pDA As Common.Classes.DataAccess, penuAdressArt As EnumAdressArt, pstrKundenNr As String, ByRef prefstrErrMsg As String) As Boolean
            Dim boolResult As Boolean
            Dim strSQL As String
            Dim objParam As Dictionary(Of String, Object)
            Dim dstData As DataSet

            boolResult = False
            prefstrErrMsg = ""
            Try
                Clear()

                strSQL = GetSQLReadString(pDA, penuAdressArt)
                ' The value goes in as the named parameter KundenNr from the dictionary below, not
                ' as text in the SQL.
                strSQL &= " Where KundenNr=@KundenNr"

                objParam = New Dictionary(Of String, Object)
                objParam.Add("KundenNr", pstrKundenNr)

                dstData = pDA.DBSelectDS(Adresse.GetDBName(penuAdressArt), strSQL, objParam)
                If dstData.Tables(0).Rows.Count <= 0 Then Exit Try
                ' Only the first row is used if several share the customer number.
                If InitByDataRow(dstData.Tables(0).Rows(0), penuAdressArt, prefstrErrMsg) = False Then Exit Try

                boolResult = True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            Finally
                If boolResult = False Then
                    Clear()
                End If
            End Try

            Return boolResult
        End Function
    End Class
End Namespace
