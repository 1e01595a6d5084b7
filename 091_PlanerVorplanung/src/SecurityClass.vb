' Supplies the rest of the program with its licence mode, database kind, SQL login data, folder
' paths and company number. Database kind and licence come from an integer returned by a native
' function in mscdpl.dll, folders and a password come from named registry values under
' HKEY_LOCAL_MACHINE, and the rest comes from calsavex.ini. Each property caches its first
' non-empty result in a private field, except FirmenNr, which rereads the INI file on every call.
' The SQL properties and FirmenNr go through VelvelorAppPath, which goes through VelvelorPath, so
' the first read of any of them triggers the registry lookup.
Imports System
Imports System.IO
Imports Microsoft.Win32

Public Class SecurityClass
    Public Enum eDatabaseType As Integer
        SQL
        Jet
        Undefined
    End Enum
    ''' <summary>
    ''' Undefined means "not yet resolved"; an unmatched code leaves it Undefined, so the native
    ''' function is called again on each later read.
    ''' </summary>
    Private DBType As eDatabaseType = eDatabaseType.Undefined
    ''' <summary>
    ''' "Demo" is both the default and the trigger for lookup; codes not listed in License keep it,
    ''' so they are requeried on every read.
    ''' </summary>
    Private Lic As String = "Demo"
    Private SQLServ As String = ""
    Private SQLUser As String = ""
    Private SQLPwd As String = ""
    Private WDPath As String = ""
    Private PLPath As String = ""
    Private WDPwd As String = ""
    Private WDAppPath As String = ""
    Private WDDokuPath As String = ""
    Private MyFirma As String = ""

    ''' <summary>
    ''' The integer returned here is the only input to DatabaseType and License.
    ''' </summary>
    Declare Function softSENTRY Lib "mscdpl.dll" () As Integer

    Public ReadOnly Property DatabaseType() As eDatabaseType

        Get
            If (DBType = eDatabaseType.Undefined) Then
                ' Codes 101, 102 and 105 give Jet, and 103, 104, 106 and 108 give SQL; for
                ' example, 104 yields SQL here and "SQL" in License, while 107 stays Undefined.
                Select Case (CInt(softSENTRY().ToString()))
                    Case 101, 102
                        DBType = eDatabaseType.Jet
                    Case 103, 104
                        DBType = eDatabaseType.SQL
                    'Testaufbau München
                    Case 105
                        DBType = eDatabaseType.Jet
                    Case 106
                        DBType = eDatabaseType.SQL
                    'Keyfile 'KFM'
                    Case 108
                        DBType = eDatabaseType.SQL
                    Case Else
                        DBType = eDatabaseType.Undefined
                End Select
            End If
            Return DBType
        End Get

    End Property

    Public ReadOnly Property License() As String
        Get
            If (Lic = "Demo") Then
                Select Case (CInt(softSENTRY().ToString()))
                    ' Codes 101 and 103 store an empty string, which differs from "Demo", so later
                    ' reads return it without calling the native function again.
                    Case 101
                        Lic = ""
                    Case 102
                        Lic = "SQL"
                    Case 103
                        Lic = ""
                    Case 104
                        Lic = "SQL"
                    'Testaufbau München
                    Case 105
                        Lic = "Schülerversion"
                    Case 106
                        Lic = "Schulversion"
                    'Demokey 22.11.06
                    Case 107
                        Lic = "Debug"
                    'Keyfile 'KFM'
                    Case 108
                        Lic = "KFM"
                End Select
            End If
            Return (Lic)
        End Get
    End Property


    Public ReadOnly Property SQLServerName() As String
        Get
            If (SQLServ.Length = 0) Then
                SQLServ = ReadIni(VelvelorAppPath + "\calsavex.ini", "Version", "SQLServer")
                ' A trailing backslash is cut, so "SRV\" becomes "SRV"; an empty entry is not
                ' cached and is looked up again next time.
                If (Right(SQLServ, 1) = "\") Then SQLServ = Left(SQLServ, SQLServ.Length - 1)
            End If
            Return SQLServ
        End Get

    End Property
    Public ReadOnly Property SQLUserName() As String
        Get
            If (SQLUser.Length = 0) Then
                SQLUser = ReadIni(VelvelorAppPath + "\calsavex.ini", "Version", "SQLUser")
            End If
            Return SQLUser
        End Get

    End Property

    Public ReadOnly Property SQLPassword() As String
        Get
            If (SQLPwd.Length = 0) Then
                ' The INI key is spelled SQLPasswort; an empty value is reread on every call.
                SQLPwd = ReadIni(VelvelorAppPath + "\calsavex.ini", "Version", "SQLPasswort")
            End If
            Return SQLPwd
        End Get

    End Property

    Public ReadOnly Property VelvelorPath() As String
        Get
            If (WDPath.Length = 0) Then
                ' A missing registry value yields "" through the default passed to GetValue.
                WDPath = GetRegkeyValue("Velvelor")
                If (WDPath = "") Then
                End If

                ' A trailing backslash lets callers append file names directly.
                If WDPath.Length > 0 AndAlso WDPath.Substring(WDPath.Length - 1) <> "\" Then WDPath = WDPath + "\"
            End If
            Return WDPath
        End Get

    End Property

    Public ReadOnly Property PlanerPath() As String
        Get
            If (PLPath.Length = 0) Then
                PLPath = GetRegkeyValue("WinPlaner")
                If (PLPath = "") Then
                End If

                If PLPath.Length > 0 AndAlso PLPath.Substring(PLPath.Length - 1) <> "\" Then PLPath = PLPath + "\"
            End If
            Return PLPath
        End Get

    End Property

    Public ReadOnly Property VelvelorPassword() As String
        Get
            If (WDPwd.Length = 0) Then
                ' Unlike the two folder properties, no backslash is appended here.
                WDPwd = GetRegkeyValue("KW")

            End If
            Return WDPwd
        End Get
    End Property

Public ReadOnly Property VelvelorAppPath() As String
Get
If (WDAppPath.Length = 0) Then


	' VelvelorPath ends in a backslash when non-empty, so the Else branch builds paths such as
	' "C:\Velvelor\calsavex.ini".
	If VelvelorPath.Substring(VelvelorPath.Length - 1) <> "\" Then
		WDAppPath = ReadIni(VelvelorPath + "\calsavex.ini", "Version", "SQLAppPath")
	Else
		WDAppPath = ReadIni(VelvelorPath + "calsavex.ini", "Version", "SQLAppPath")
	End If
	' If the INI file has no SQLAppPath, the Velvelor folder is used as the
	' application folder.
	If (WDAppPath.Length = 0) Then
		' WDPath was filled by the VelvelorPath call above and already ends in a backslash.
		WDAppPath = WDPath
	Else
		If (WDAppPath.Substring(WDAppPath.Length - 1) <> "\") Then WDAppPath += "\"
	End If

End If
Return WDAppPath
End Get

End Property

    Public ReadOnly Property VelvelorDokuPath() As String
        Get
            If (WDDokuPath.Length = 0) Then
                ' The VelvelorPath call here also fills WDPath, which the fallback below relies
                ' on.
                WDDokuPath = ReadIni(VelvelorPath & "\calsavex.ini", "Version", "SQLDokuPath")
                If (WDDokuPath.Length = 0) Then
                    ' Without an SQLDokuPath entry, documents go to the "Dokumente" folder
                    ' under the Velvelor folder.
                    WDDokuPath = WDPath & "Dokumente\"
                Else
                    If (WDDokuPath.Substring(WDDokuPath.Length - 1) <> "\") Then WDDokuPath = WDDokuPath + "\"
                End If
            End If

            Return WDDokuPath
        End Get
    End Property


    Public ReadOnly Property FirmenNr() As String
        Get
            ' Read anew on each call, so a changed Letzte_Firma entry takes effect at once.
            MyFirma = ReadIni(VelvelorAppPath & "\calsavex.ini", "Letzte_Firma", "Firma")
            If (MyFirma.Length = 0) Then
                MyFirma = "001"
            Else
                ' The format "0##" pads the number to three digits, so "7" becomes "007"; a
                ' non-numeric entry makes CInt throw.
                MyFirma = Format(CInt(MyFirma), "0##")
            End If
            Return MyFirma
        End Get
    End Property


    Public Function ChangeVelvelorDrive(ByVal PathFile As String) As String
        Dim outFile As String
        ' Only the first character, the drive letter, is replaced. "D:\Daten\a.doc" with an
        ' application path of "C:\Velvelor\" gives "C:\Daten\a.doc". An empty input throws and
        ' is returned unchanged.
        Try
            ' VelvelorAppPath supplies the drive letter, and Trim removes surrounding spaces
            ' before the first character is dropped.
            outFile = VelvelorAppPath.Substring(0, 1) &
                Trim(PathFile).Substring(1)
        Catch ex As Exception
            outFile = PathFile
        End Try
        Return outFile
    End Function
    ''' <summary>
    ''' Returns the text after "=" for Key within section Application, matching case-insensitively,
    ''' or "" when the file, section or key is absent or reading fails. The header line must equal
    ''' the bracketed name exactly, so "[Version] " with a trailing space is skipped.
    ''' </summary>
    Private Function ReadIni(ByVal FileName As String, ByVal Application As String, ByVal Key As String) As String
        Dim myStream As StreamReader
        Dim strLine As String
        Dim strRet As String = ""

        Try
            myStream = New StreamReader(FileName)
            strLine = myStream.ReadLine()
            Do While (Not strLine Is Nothing)
                If strLine.ToUpper = "[" + Application.ToUpper + "]" Then
                    strLine = myStream.ReadLine()
                    ' This scan stops at the next section header, so the same key
                    ' further down the file does not match.
                    Do While Not strLine Is Nothing
                        If strLine.StartsWith("[") Then Exit Do
                        ' For Key "SQLUser", the line "sqluser=sa" gives "sa"; the length test
                        ' needs at least one character after "=", and spaces before "=" prevent a
                        ' match.
                        If strLine.Length > (Key.Length + 1) AndAlso strLine.Substring(0, Key.Length + 1).ToUpper = Key.ToUpper + "=" Then
                            strRet = strLine.Substring(strLine.IndexOf("=") + 1)
                            Exit Do
                        End If
                        strLine = myStream.ReadLine()
                    Loop
                    ' Only the first section with the requested name is searched, whether or not
                    ' the key was found there.
                    Exit Do
                End If
                strLine = myStream.ReadLine()
            Loop
            myStream.Close()
        Catch Ex As FileNotFoundException

        Catch Ex As Exception

        End Try
        Return strRet
    End Function
    Private Function GetRegkeyValue(ByVal KeyName As String) As String
        Dim myKey As RegistryKey
        Dim ReturnValue As String
        ' CreateSubKey opens the subkey and creates it when it is absent; the key is closed after
        ' a single value has been read.
        myKey = Registry.LocalMachine.CreateSubKey("Software\Codex\Pfade")
        ReturnValue = myKey.GetValue(KeyName, "").ToString
        myKey.Close()
        Return ReturnValue
    End Function


End Class
