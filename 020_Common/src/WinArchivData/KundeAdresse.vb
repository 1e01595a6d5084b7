' Holds a customer address as plain strings and formats it as text. Each setter turns Nothing into
' an empty string and, except for AdressArt, cuts the value to the matching MaxLen constant. As a
' result, stored values never exceed those lengths and the getters never return Nothing.
' Name1VornameVorNachname reorders Name1 for display, and both formatting functions use it instead
' of Name1 directly. No change notification is raised.
Namespace WinArchivData
Public Class KundeAdresse

    ''' <summary>
    ''' The setters enforce these limits with Left, which returns shorter strings unchanged; a
    ''' KundenNr set to eight characters keeps only the first seven.
    ''' </summary>
    Public Const AdressAnredeMaxLen As Integer = 25
    Public Const BrancheMaxLen As Integer = 20
    Public Const eMailMaxLen As Integer = 100
    Public Const HomepageMaxLen As Integer = 100
    Public Const KundenNrMaxLen As Integer = 7
    Public Const Name1MaxLen As Integer = 40
    Public Const Name2MaxLen As Integer = 40
    Public Const Name3MaxLen As Integer = 40
    Public Const Name4MaxLen As Integer = 40
    Public Const NKZMaxLen As Integer = 3
    Public Const OrtMaxLen As Integer = 40
    Public Const PLZ1MaxLen As Integer = 5
    Public Const PLZ2MaxLen As Integer = 5
    Public Const PostfachMaxLen As Integer = 10
    Public Const StraßeMaxLen As Integer = 40
    Public Const TelefaxMaxLen As Integer = 20
    Public Const Telefon1MaxLen As Integer = 20
    Public Const Telefon2MaxLen As Integer = 20

    Private _AdressAnrede As String = ""
    Private _AdressArt As String = ""
    Private _Branche As String = ""
    Private _eMail As String = ""
    Private _Homepage As String = ""
    Private _KundenNr As String = ""
    Private _Name1 As String = ""
    Private _Name2 As String = ""
    Private _Name3 As String = ""
    Private _Name4 As String = ""
    Private _NKZ As String = ""
    Private _Ort As String = ""
    Private _PLZ1 As String = ""
    Private _PLZ2 As String = ""
    Private _Postfach As String = ""
    Private _Straße As String = ""
    Private _Telefax As String = ""
    Private _Telefon1 As String = ""
    Private _Telefon2 As String = ""

    Public Property AdressAnrede As String
        Get
            Return Me._AdressAnrede
        End Get
        Set(value As String)
            ' Longer input is cut silently; no error is raised.
            Me._AdressAnrede = Left(If(value, ""), AdressAnredeMaxLen)
        End Set
    End Property
    Public Property AdressArt As String
        Get
            Return _AdressArt
        End Get
        Set(value As String)
            ' This is the only setter without a length limit; it only maps Nothing to an empty
            ' string.
            Me._AdressArt = If(value, "")
        End Set
    End Property
    Public Property Branche As String
        Get
            Return Me._Branche
        End Get
        Set(value As String)
            Me._Branche = Left(If(value, ""), BrancheMaxLen)
        End Set
    End Property
    Public Property eMail As String
        Get
            Return Me._eMail
        End Get
        Set(value As String)
            Me._eMail = Left(If(value, ""), eMailMaxLen)
        End Set
    End Property
    Public Property Homepage As String
        Get
            Return Me._Homepage
        End Get
        Set(value As String)
            Me._Homepage = Left(If(value, ""), HomepageMaxLen)
        End Set
    End Property
    Public Property KundenNr As String
        Get
            Return Me._KundenNr
        End Get
        Set(value As String)
            Me._KundenNr = Left(If(value, ""), KundenNrMaxLen)
        End Set
    End Property
    Public Property Name1 As String
        Get
            Return Me._Name1
        End Get
        Set(value As String)
            Me._Name1 = Left(If(value, ""), Name1MaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Swaps Name1 in the form "Nachname, Vorname" at the first comma, so "B, A" gives "A B".
    ''' Without a comma, Name1 is returned trimmed. With a leading comma, ", A" yields "A" because
    ''' the empty part is trimmed away. Later commas stay in the part that moves to the front: "B,
    ''' A, C" gives "A, C B".
    ''' </summary>
    Public ReadOnly Property Name1VornameVorNachname As String
        Get
            Dim strResult As String = If(Me.Name1, "") ' "Nachname, Vorname"   Kann auch leer sein
            ' InStr is 1-based and returns 0 when there is no comma, so i - 1 is the length of the
            ' text before the comma.
            Dim i As Integer = InStr(strResult, ",")
            If i > 0 Then
                Dim strName As String = Trim(Left(strResult, i - 1))
                strResult = Trim(Mid(strResult, i + 1)) & " " & strName
            End If
            Return Trim(strResult)
        End Get
    End Property
    Public Property Name2 As String
        Get
            Return Me._Name2
        End Get
        Set(value As String)
            Me._Name2 = Left(If(value, ""), Name2MaxLen)
        End Set
    End Property
    Public Property Name3 As String
        Get
            Return Me._Name3
        End Get
        Set(value As String)
            Me._Name3 = Left(If(value, ""), Name3MaxLen)
        End Set
    End Property
    Public Property Name4 As String
        Get
            Return Me._Name4
        End Get
        Set(value As String)
            Me._Name4 = Left(If(value, ""), Name4MaxLen)
        End Set
    End Property
    Public Property NKZ As String
        Get
            Return Me._NKZ
        End Get
        Set(value As String)
            Me._NKZ = Left(If(value, ""), NKZMaxLen)
        End Set
    End Property
    Public Property Ort As String
        Get
            Return Me._Ort
        End Get
        Set(value As String)
            Me._Ort = Left(If(value, ""), OrtMaxLen)
        End Set
    End Property
    Public Property PLZ1 As String
        Get
            Return Me._PLZ1
        End Get
        Set(value As String)
            Me._PLZ1 = Left(If(value, ""), PLZ1MaxLen)
        End Set
    End Property
    Public Property PLZ2 As String
        Get
            Return Me._PLZ2
        End Get
        Set(value As String)
            Me._PLZ2 = Left(If(value, ""), PLZ2MaxLen)
        End Set
    End Property
    Public Property Postfach As String
        Get
            Return Me._Postfach
        End Get
        Set(value As String)
            Me._Postfach = Left(If(value, ""), PostfachMaxLen)
        End Set
    End Property
    Public Property Straße As String
        Get
            Return Me._Straße
        End Get
        Set(value As String)
            Me._Straße = Left(If(value, ""), StraßeMaxLen)
        End Set
    End Property
    Public Property Telefax As String
        Get
            Return Me._Telefax
        End Get
        Set(value As String)
            Me._Telefax = Left(If(value, ""), TelefaxMaxLen)
        End Set
    End Property
    Public Property Telefon1 As String
        Get
            Return Me._Telefon1
        End Get
        Set(value As String)
            Me._Telefon1 = Left(If(value, ""), Telefon1MaxLen)
        End Set
    End Property
    Public Property Telefon2 As String
        Get
            Return Me._Telefon2
        End Get
        Set(value As String)
            Me._Telefon2 = Left(If(value, ""), Telefon2MaxLen)
        End Set
    End Property

    ''' <summary>
    ''' Builds a multi-line address in which each line ends in vbCrLf and empty parts are skipped.
    ''' The order is the optional salutation, the reordered Name1, Name2 to Name4, then Postfach or
    ''' street, then the city line.
    ''' </summary>
    Public Function GetAnschrift(pbolMitAnrede As Boolean) As String
        Dim strResult As String = ""
        Dim strAdresse As String = ""
        If pbolMitAnrede AndAlso Not String.IsNullOrEmpty(Me.AdressAnrede) Then
            strAdresse = strAdresse & Me.AdressAnrede & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name1VornameVorNachname) Then
            strAdresse = strAdresse & Me.Name1VornameVorNachname & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name2) Then
            strAdresse = strAdresse & Me.Name2 & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name3) Then
            strAdresse = strAdresse & Me.Name3 & vbCrLf
        End If
        If Not String.IsNullOrEmpty(Me.Name4) Then
            strAdresse = strAdresse & Me.Name4 & vbCrLf
        End If
        ' A Postfach takes precedence over the street, and the city line below then uses PLZ2
        ' instead of PLZ1 when PLZ2 is filled.
        If Not String.IsNullOrEmpty(Me.Postfach) Then
            strAdresse = strAdresse & "Postfach " & Me.Postfach & vbCrLf
        ElseIf Not String.IsNullOrEmpty(Me.Straße) Then
            strAdresse = strAdresse & Me.Straße & vbCrLf
        End If
        strResult = ""
        ' The city line is NKZ with a dash, the postal code, then Ort; for example NKZ D, PLZ1
        ' 12345 and Ort X give "D-12345 X".
        If Not String.IsNullOrEmpty(Me.NKZ) Then
            strResult = strResult & Me.NKZ & "-"
        End If
        If Not String.IsNullOrEmpty(Me.Postfach) AndAlso Not String.IsNullOrEmpty(Me.PLZ2) Then
            strResult = strResult & Me.PLZ2 & " "
        Else
            ' A space is always appended here, so strResult is never empty and the check below
            ' always passes. When NKZ, the postal code and Ort are all empty, Trim leaves nothing
            ' and the address still ends with a bare line break.
            strResult = strResult & Me.PLZ1 & " "
        End If
        If Not String.IsNullOrEmpty(Me.Ort) Then
            strResult = strResult & Me.Ort
        End If
        If Not String.IsNullOrEmpty(strResult) Then
            ' Trim drops the trailing space left when Ort is empty, so "D-12345 " becomes
            ' "D-12345".
            strAdresse = strAdresse & strResult.Trim & vbCrLf
        End If
        Return strAdresse
    End Function

    ''' <summary>
    ''' Returns the one-line form "name, city". The separator is kept when a part is empty: with
    ''' only Ort X the result is ", X", and with neither part it is ", ".
    ''' </summary>
    Public Function GetAnschriftAnrufliste() As String
        Dim strName As String = ""
        Dim strOrt As String = ""
        If Not String.IsNullOrEmpty(Me.Name1VornameVorNachname) Then
            strName = Me.Name1VornameVorNachname
        End If
        If Not String.IsNullOrEmpty(Me.Ort) Then
            strOrt = Me.Ort
        End If
        Return String.Format("{0}, {1}", strName, strOrt)
    End Function

End Class
End Namespace
