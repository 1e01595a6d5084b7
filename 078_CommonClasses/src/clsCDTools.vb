' Wraps registry access, window-geometry persistence and INI-file reading and writing for one
' program. The public get, set and del methods only pick a hive (CurrentUser or LocalMachine) and
' a mode, then hand off to three private workers. Those workers share one rule for building the
' key path from CODEX_KEY, ProgrammName and the caller's subkey. The form methods keep a window's
' bounds and state under a CurrentUser key whose name includes a signature of the current monitor
' layout, so FormPositionSpeichern and FormPositionLaden pair up only while that layout is
' unchanged. ReadIni parses the file itself, while SchreibeINI delegates to the Windows profile
' API.
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.IO

Public Class clsCdTools

    ''' <summary>
    ''' Root of every key the registry helpers build; ProgrammName and the caller's subkey are
    ''' appended below it unless the subkey starts with a backslash.
    ''' </summary>
    Private Const CODEX_KEY As String = "Software\Codex\"

    ''' <summary>
    ''' Program segment inserted after CODEX_KEY; it must not be Nothing because every path builder
    ''' reads its Length, and an empty string makes the registry helpers skip the segment.
    ''' </summary>
    Private MyProgramm As String
    ''' <summary>
    ''' When True, a missing value read through getRegKey* is written back with its default, and
    ''' LocalMachine keys are opened writable on read; False unless set.
    ''' </summary>
    Private MyKeyAnlegen As Boolean = False

    Public Property ProgrammName() As String
        Get
            Return MyProgramm
        End Get
        Set(ByVal value As String)
            MyProgramm = value
        End Set
    End Property

    Public Property KeyAnlegenWennNichtVorhanden() As Boolean
        Get
            Return MyKeyAnlegen
        End Get
        Set(ByVal value As Boolean)
            MyKeyAnlegen = value
        End Set
    End Property


    Public Sub New()
        ' Defaults the program segment to the application's product name.
        MyProgramm = Application.ProductName.ToString
    End Sub

    Public Sub New(ByVal Prog As String)
        MyProgramm = Prog
    End Sub


    Private Enum eReg
        CurrentUser = 0
        LocaleMachine = 1
    End Enum
    Private Enum eDelete
        Value = 0
        SubKey
        SubKeyTree
    End Enum

#Region "Reading / Writing Registry - Values"

    ''' <summary>
    ''' The overloads of each get and set method differ only in the type of the default or value,
    ''' and that type later decides whether a string or an integer is read or written.
    ''' </summary>
    Public Function getRegKeyCU(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As String) As String
        Return CType(regKeyLesen(SubKeyName, ValueName, DefaultValue, eReg.CurrentUser), String)
    End Function

    Public Function getRegKeyCU(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As Integer) As Integer
        Return CType(regKeyLesen(SubKeyName, ValueName, CType(DefaultValue, Object), eReg.CurrentUser), Integer)
    End Function

    Public Function getRegKeyLM(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As String) As String
        Return CType(regKeyLesen(SubKeyName, ValueName, CType(DefaultValue, Object), eReg.LocaleMachine), String)
    End Function

    Public Function getRegKeyLM(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As Integer) As Integer
        Return CType(regKeyLesen(SubKeyName, ValueName, DefaultValue, eReg.LocaleMachine), Integer)
    End Function

    Public Sub setRegKeyCU(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As String)
        regKeySchreiben(SubKeyName, ValueName, DefaultValue, eReg.CurrentUser)
    End Sub

    Public Sub setRegKeyCU(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As Integer)
        regKeySchreiben(SubKeyName, ValueName, CType(DefaultValue, Object), eReg.CurrentUser)
    End Sub

    Public Sub setRegKeyLM(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As String)
        regKeySchreiben(SubKeyName, ValueName, DefaultValue, eReg.LocaleMachine)
    End Sub

    Public Sub setRegKeyLM(ByVal SubKeyName As String, ByVal ValueName As String, ByVal DefaultValue As Integer)
        regKeySchreiben(SubKeyName, ValueName, CType(DefaultValue, Object), eReg.LocaleMachine)
    End Sub

#End Region

#Region "Deleting Registry Values"


    ''' <summary>
    ''' In the SubKey and SubKeyTree variants, ValueName names the child key to delete under the
    ''' built path, not a registry value.
    ''' </summary>
    Public Sub delRegSubKeyLM(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.LocaleMachine, eDelete.SubKey)
    End Sub

    Public Sub delRegSubKeyCU(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.CurrentUser, eDelete.SubKey)
    End Sub

    Public Sub delRegSubKeyTreeLM(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.LocaleMachine, eDelete.SubKeyTree)
    End Sub

    Public Sub delRegSubKeyTreeCU(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.CurrentUser, eDelete.SubKeyTree)
    End Sub

    Public Sub delRegKeyValueLM(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.LocaleMachine, eDelete.Value)
    End Sub

    Public Sub delRegKeyValueCU(ByVal KeyName As String, ByVal ValueName As String)
        regKeyLoeschen(KeyName, ValueName, eReg.CurrentUser, eDelete.Value)
    End Sub


#End Region

#Region "Private RegKey Functions"

    ''' <summary>
    ''' Read from Registry
    ''' </summary>
    ''' <param name="KeyName">Subkey</param>
    ''' <param name="ValueName">Value</param>
    ''' <param name="DefaultValue">Wert wenn die angegebene Einstellung nicht gefunden wurde</param>
    ''' <param name="location">CurrentUser oder LocalMachine</param>
    ''' <returns>Wert der Einstellung oder der übergebene Standardwert wenn keine Einstellung gefunden wurde</returns>
    Private Function regKeyLesen(ByVal KeyName As String, ByVal ValueName As String, ByVal DefaultValue As Object, ByVal location As eReg) As Object
        ' Stays Nothing if the value exists but DefaultValue is neither a String nor an Int16 or
        ' Int32.
        regKeyLesen = Nothing

        Dim myReg As RegistryKey = Nothing
        ' DefaultValue must not be Nothing, because its runtime type alone selects the conversion
        ' applied below.
        Dim myRegType As Type = DefaultValue.GetType
        Dim found As Boolean = False

        ' Path rule shared by all three workers: with ProgrammName "App", KeyName "Opt" gives
        ' CODEX_KEY & "App\Opt", an empty KeyName gives CODEX_KEY & "App\", and "\Software\Other"
        ' drops the prefix and yields "Software\Other" relative to the hive root.
        Dim SubKeyName As String = CODEX_KEY
        If MyProgramm.Length > 0 Then SubKeyName &= Me.MyProgramm & "\"

        If KeyName.Length > 0 Then
            If KeyName.Substring(0, 1) = "\" Then
                ' A lone backslash would address the hive root itself, so reading returns the
                ' default without touching the registry.
                If KeyName.Length = 1 Then
                    Return DefaultValue
                Else
                    SubKeyName = KeyName.Substring(1)
                End If
            Else
                SubKeyName &= KeyName
            End If
        End If

        Select Case location
            Case eReg.CurrentUser
                ' CurrentUser keys are always opened writable; LocalMachine keys are writable only
                ' when the flag allows a default to be written back.
                myReg = Registry.CurrentUser.OpenSubKey(SubKeyName, True)
            Case eReg.LocaleMachine
                myReg = Registry.LocalMachine.OpenSubKey(SubKeyName, Me.MyKeyAnlegen)
        End Select
        ' A missing key is created even on a read, so the value-name scan below always has a key
        ' to work on.
        If myReg Is Nothing Then
            Select Case location
                Case eReg.CurrentUser
                    myReg = Registry.CurrentUser.CreateSubKey(SubKeyName)
                Case eReg.LocaleMachine
                    myReg = Registry.LocalMachine.CreateSubKey(SubKeyName)
            End Select
        End If

        Dim sName As String
        ' Existence is tested by scanning the value names rather than relying on GetValue's
        ' default, so the branch below can tell a missing value from a stored one.
        For Each sName In myReg.GetValueNames
            If sName = ValueName Then
                found = True
                Exit For
            End If
        Next

        Try
            If found = True Then
                Select Case myRegType.Name
                    Case "String"
                        regKeyLesen = CType(myReg.GetValue(ValueName, DefaultValue), String)

                    Case "Int16", "Int32", "Integer"
                        regKeyLesen = CType(myReg.GetValue(ValueName, DefaultValue), Integer)
                End Select
            Else
                ' Persists the default so the next read finds it; with the flag off, the registry
                ' stays unchanged and only the default is returned.
                If Me.MyKeyAnlegen = True Then
                    Select Case myRegType.Name
                        Case "String"
                            myReg.SetValue(ValueName, CType(DefaultValue, String))
                        Case "Int16", "Int32", "Integer"
                            myReg.SetValue(ValueName, CType(DefaultValue, Integer))
                    End Select
                End If
                regKeyLesen = DefaultValue
            End If
        Finally
            ' Closes the key after either branch, including when CType cannot convert a stored
            ' value, for example an integer read of a value holding "abc"; that exception still
            ' reaches the caller.
            myReg.Close()
        End Try

    End Function

    ''' <summary>
    ''' Write value to Registry
    ''' </summary>
    ''' <param name="KeyName">Subkey</param>
    ''' <param name="ValueName">Value</param>
    ''' <param name="Value">Value to write</param>
    ''' <param name="location">CurrentUser oder LocalMachine</param>
    Private Sub regKeySchreiben(ByVal KeyName As String, ByVal ValueName As String, ByVal Value As Object, ByVal location As eReg)
        Dim myReg As RegistryKey = Nothing
        ' Same precondition as reading: Value must not be Nothing.
        Dim myRegType As Type = Value.GetType

        Dim SubKeyName As String = CODEX_KEY
        If MyProgramm.Length > 0 Then SubKeyName &= Me.MyProgramm & "\"

        If KeyName.Length > 0 Then
            If KeyName.Substring(0, 1) = "\" Then
                If KeyName.Length = 1 Then
                    Exit Sub
                Else
                    SubKeyName = KeyName.Substring(1)
                End If
            Else
                SubKeyName &= KeyName
            End If
        End If

        Select Case location
            Case eReg.CurrentUser
                myReg = Registry.CurrentUser.OpenSubKey(SubKeyName, True)
            Case eReg.LocaleMachine
                myReg = Registry.LocalMachine.OpenSubKey(SubKeyName, True)
        End Select
        If myReg Is Nothing Then
            Select Case location
                Case eReg.CurrentUser
                    myReg = Registry.CurrentUser.CreateSubKey(SubKeyName)
                Case eReg.LocaleMachine
                    myReg = Registry.LocalMachine.CreateSubKey(SubKeyName)
            End Select
        End If

        If myReg Is Nothing = False Then
            Select Case myRegType.Name
                Case "String"
                    ' SetValue infers the registry kind from the .NET type, so the String
                    ' overloads store string values and the Integer overloads store DWORD values.
                    myReg.SetValue(ValueName, CType(Value, String))

                Case "Int16", "Int32", "Integer"
                    myReg.SetValue(ValueName, CType(Value, Integer))
            End Select
        End If

        myReg.Close()
    End Sub

    ''' <summary>
    ''' Lösche eine Einstellung in der Registry
    ''' </summary>
    ''' <param name="KeyName">Subkey</param>
    ''' <param name="ValueName">Value</param>
    ''' <param name="location">CurrentUser oder LocalMachine</param>
    ''' <param name="delType">Value, SubKey oder SubkeyTree</param>
    Private Sub regKeyLoeschen(ByVal KeyName As String, ByVal ValueName As String, ByVal location As eReg, ByVal delType As eDelete)
        Dim myReg As RegistryKey = Nothing

        Dim SubKeyName As String = CODEX_KEY
        If MyProgramm.Length > 0 Then SubKeyName &= Me.MyProgramm & "\"

        If KeyName.Length > 0 Then
            If KeyName.Substring(0, 1) = "\" Then
                If KeyName.Length = 1 Then
                    Exit Sub
                Else
                    SubKeyName = KeyName.Substring(1)
                End If
            Else
                SubKeyName &= KeyName
            End If
        End If

        Select Case location
            Case eReg.CurrentUser
                ' Unlike the read and write paths, a missing key is not created, and the method
                ' then does nothing.
                myReg = Registry.CurrentUser.OpenSubKey(SubKeyName, True)
            Case eReg.LocaleMachine
                myReg = Registry.LocalMachine.OpenSubKey(SubKeyName, True)
        End Select

        If myReg Is Nothing = False Then
            ' Any failure is swallowed, such as a missing value or a subkey that still has
            ' children for DeleteSubKey, so callers get no signal whether anything was deleted.
            Try
                Select Case delType
                    Case eDelete.Value
                        myReg.DeleteValue(ValueName)
                    Case eDelete.SubKey
                        myReg.DeleteSubKey(ValueName)
                    Case eDelete.SubKeyTree
                        myReg.DeleteSubKeyTree(ValueName)
                End Select
            Catch ex As Exception

            End Try
            myReg.Close()
        End If

    End Sub


#End Region

#Region "FormPositionierung"


    Public Sub FormPositionLaden(ByRef MyForm As Form)
        ' Zero sizes mean no fallback size, so an unknown or off-screen position leads to the
        ' full-screen branches.
        FormPositionLaden(MyForm, 0, 0)
    End Sub


    Public Sub FormPositionLaden(ByRef MyForm As Form, ByVal defWidth As Integer, ByVal defHeight As Integer)
        Dim KeyName As String = CODEX_KEY & MyProgramm & "\Position"
        Dim GelesenTop As Integer
        Dim GelesenLeft As Integer
        Dim WindowFound As Boolean = False
        Dim DefaultFound As Boolean = False

        ' A fallback size counts only when both dimensions are positive.
        If defHeight > 0 And defWidth > 0 Then DefaultFound = True

        'Erst mal die Positon innerhalb des TEmpsschlüssels ermitteln
        KeyName &= Me.getScreenResolutionString

        ' The layout signature is appended directly after "Position" with no separator. Two
        ' screens of 1920x1080 and 1280x1024 give ...\Position2-1920x1080-1280x1024, so a changed
        ' monitor setup starts with no saved entry.
        Dim mReg As RegistryKey = Nothing
        mReg = Registry.CurrentUser.OpenSubKey(KeyName, True)

        If mReg Is Nothing = False Then
            ' Missing Top or Left values fall back to the form's current coordinates.
            GelesenTop = CType(mReg.GetValue("Top", MyForm.Top), Integer)
            GelesenLeft = CType(mReg.GetValue("Left", MyForm.Left), Integer)

            For i As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
                ' A saved top-left corner is accepted only when it lies inside some screen's
                ' working area, with the bottom and right edges exclusive; if several screens
                ' match, the same values are simply applied again.
                If GelesenTop >= System.Windows.Forms.Screen.AllScreens(i).WorkingArea.Top And _
                    GelesenTop < System.Windows.Forms.Screen.AllScreens(i).WorkingArea.Bottom And _
                    GelesenLeft >= System.Windows.Forms.Screen.AllScreens(i).WorkingArea.Left And _
                    GelesenLeft < System.Windows.Forms.Screen.AllScreens(i).WorkingArea.Right Then

                    MyForm.Top = GelesenTop
                    MyForm.Left = GelesenLeft
                    MyForm.Height = CType(mReg.GetValue("Height", MyForm.Height), Integer)
                    MyForm.Width = CType(mReg.GetValue("Width", MyForm.Width), Integer)
                    ' The state was stored as the integer of FormWindowState and is cast back
                    ' here.
                    MyForm.WindowState = CType(CType(mReg.GetValue("State", MyForm.WindowState), Integer), System.Windows.Forms.FormWindowState)
                    WindowFound = True
                End If
            Next
            ' The saved position lies off every current screen: centre the form at the fallback
            ' size, or without one fill the primary working area in the normal state.
            If WindowFound = False Then
                If DefaultFound = True Then
                    MyForm.Height = defHeight
                    MyForm.Width = defWidth
                    MyForm.WindowState = FormWindowState.Normal
                    MyForm.StartPosition = FormStartPosition.CenterScreen
                Else
                    'im primaryScreen
                    MyForm.Top = Screen.PrimaryScreen.WorkingArea.Top
                    MyForm.Left = Screen.PrimaryScreen.WorkingArea.Left
                    MyForm.Height = Screen.PrimaryScreen.WorkingArea.Height
                    MyForm.Width = Screen.PrimaryScreen.WorkingArea.Width
                    MyForm.WindowState = FormWindowState.Normal
                End If
            End If
            mReg.Close()
        Else
            ' No entry exists for this layout yet: centre the form at the fallback size, otherwise
            ' start it maximized.
            If DefaultFound = True Then
                MyForm.Height = defHeight
                MyForm.Width = defWidth
                MyForm.WindowState = System.Windows.Forms.FormWindowState.Normal
                MyForm.StartPosition = FormStartPosition.CenterScreen
            Else
                MyForm.WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub

    Public Sub FormPositionSpeichern(ByRef MyForm As Form)
        Dim KeyName As String = CODEX_KEY & MyProgramm & "\Position"

        'erst mal in den Zeitkey wechseln
        KeyName &= Me.getScreenResolutionString

        Dim mReg As RegistryKey = Nothing
        mReg = Registry.CurrentUser.OpenSubKey(KeyName, True)

        If mReg Is Nothing Then
            mReg = Registry.CurrentUser.CreateSubKey(KeyName)
        End If

        ' Integers are stored as DWORD values, matching the Integer casts in FormPositionLaden.
        mReg.SetValue("Top", MyForm.Top)
        mReg.SetValue("Left", MyForm.Left)
        mReg.SetValue("Height", MyForm.Height)
        mReg.SetValue("Width", MyForm.Width)
        mReg.SetValue("State", CType(MyForm.WindowState, Integer))
        mReg.Close()
    End Sub

    Private Function getScreenResolutionString() As String
        ' Starts with the screen count, followed by each screen's full bounds (not its working
        ' area) in AllScreens order, so reordering monitors also yields a different key.
        Dim Aufloesung As String = CType(System.Windows.Forms.Screen.AllScreens.Length, String)
        For i As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
            Aufloesung &= "-" & Screen.AllScreens(i).Bounds.Width & "x" & Screen.AllScreens(i).Bounds.Height
        Next
        Return Aufloesung
    End Function

#End Region

#Region "Einstellungen in ini-Datei"

    ''' <summary>
    ''' Returns "" when the file, section or key is missing, when the value is empty, or on any read
    ''' error; callers cannot tell these cases apart.
    ''' </summary>
    Public Function ReadIni(ByVal FileName As String, ByVal Application As String, ByVal Key As String) As String

        Dim MyReader As StreamReader = Nothing
        Dim mKeyValue As String = ""

        Try
            ' Encoding.Default reads the file in the system ANSI code page.
            MyReader = New StreamReader(FileName, System.Text.Encoding.Default)

            Dim line As String = MyReader.ReadLine
            Do While Not line Is Nothing
                ' A section line must match exactly apart from case, so surrounding spaces or
                ' trailing text on the header line prevent a match.
                If line.ToUpper = "[" & Application.ToUpper & "]" Then
                    line = MyReader.ReadLine
                    Do While Not line Is Nothing
                        ' The line must be longer than "key=", so an empty value never matches,
                        ' and no spaces may sit around the key. For Key "Path", the line
                        ' "PATH=abc" compares "PATH=" with "PATH=" and returns "abc".
                        If line.Length > Key.Length + 1 Then
                            If line.Substring(0, Key.Length + 1).ToUpper = Key.ToUpper & "=" Then
                                ' The value is everything after the first equals sign, left
                                ' untrimmed.
                                mKeyValue = line.Substring(line.IndexOf("=") + 1)
                                Exit Do

                            End If
                        End If
                        ' At end of file the line becomes Nothing and reading its Length throws;
                        ' the general catch below absorbs that, and the result stays empty.
                        line = MyReader.ReadLine
                        If line.Length > 0 Then
                            ' The next section header ends the search within this section.
                            If line.ToUpper.Substring(0, 1) = "[" Then
                                Exit Do
                            End If
                        End If
                    Loop
                    ' Only the first matching section is examined.
                    Exit Do

                End If
                line = MyReader.ReadLine
            Loop
        Catch ex1 As System.IO.FileNotFoundException
        Catch ex As Exception

        Finally
            Try
                ' Guarded separately because MyReader is still Nothing when opening the file
                ' failed.
                MyReader.Close()
            Catch ex As Exception
            End Try
        End Try
        ReadIni = mKeyValue
    End Function


    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
    (ByVal pApplicationName As String, ByVal pKeyName As String, ByVal pString As String, ByVal pFileName As String) As Long

    Public Function SchreibeINI(ByVal Filename As String, ByVal Application As String, ByVal Key As String, ByVal Value As String) As Boolean
        Try
            ' The API's own return value is ignored, so True only means the call did not throw.
            WritePrivateProfileString(Application, Key, Value, Filename)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


#End Region

End Class
