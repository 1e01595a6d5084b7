' Holds one call-log entry as private backing fields behind properties that report changes through
' the inherited OnPropertyChanged. Each property has a public name constant, which is the string
' passed to the notification. Every text field except Notiz also has a MaxLen constant, which its
' setter passes to Left as the cut length. A setter first normalises its input, then compares it
' with the stored value, then writes the field, and only after that raises the event, so a handler
' that reads the property sees the new value. No setter reads or writes another property, so the
' properties can be set in any order.
Option Strict On
Option Explicit On

Imports Common.VB.Classes

Namespace Common.VB.Data.Entities

''' <summary>
''' Call-log record. Every setter returns early when the new value equals the stored one, so
''' PropertyChanged fires only on a real change. Text setters turn Nothing into "" and cut the text
''' to its MaxLen, so no text field is ever Nothing.
''' </summary>
Public Class Anrufliste
    Inherits PropertyChangedBase

    ''' <summary>
    ''' The value is the exact property name, and OnPropertyChanged receives this constant. Because
    ''' it is public, a handler can compare the event's property name with it instead of with a
    ''' literal. If the property is renamed and this string is not, bound listeners hear nothing of
    ''' its changes.
    ''' </summary>
    Public Const AnrufIDPropertyName As String = "AnrufID"
    Dim _AnrufID As Int32 = 0

    ''' <summary>
    ''' Starts at 0, so setting 0 on a new record raises no event; the same holds for the other
    ''' Int32 properties.
    ''' </summary>
    Public Property AnrufID() As Int32
        Get
            Return _AnrufID
        End Get
        Set(ByVal value As Int32)
            ' Int32 equality is exact and there is no range check. Negative numbers and
            ' Int32.MinValue are stored like any other value; only a repeat of the current number
            ' is dropped.
            If value = _AnrufID Then
                Return
            End If
            _AnrufID = value
            OnPropertyChanged(AnrufIDPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Longer input is cut to this count of characters. Shorter text, including "", is accepted as
    ''' it is, because the setter only applies Left and checks no GUID format.
    ''' </summary>
    Public Const AnruflisteGUIDMaxLen As Integer = 36
    Public Const AnruflisteGUIDPropertyName As String = "AnruflisteGUID"
    Dim _AnruflisteGUID As String = ""
    Public Property AnruflisteGUID() As String
        Get
            Return _AnruflisteGUID
        End Get
        Set(ByVal value As String)
            ' Left keeps the whole string when it is shorter than 36 characters and otherwise the
            ' first 36, so a 40-character input stores only its first 36. Trimming happens before
            ' the comparison, so an input that differs only after character 36 counts as unchanged
            ' and raises nothing.
            Dim temp = Left(If(value, ""), AnruflisteGUIDMaxLen)
            ' String.Equals compares ordinally, so a change in letter case alone counts as a
            ' change and raises the event.
            If String.Equals(temp, _AnruflisteGUID) Then
                Return
            End If
            _AnruflisteGUID = temp
            OnPropertyChanged(AnruflisteGUIDPropertyName)
        End Set
    End Property

    Public Const AnsprechNrPropertyName As String = "AnsprechNr"
    Dim _AnsprechNr As Int32 = 0

    Public Property AnsprechNr() As Int32
        Get
            Return _AnsprechNr
        End Get
        Set(ByVal value As Int32)
            If value = _AnsprechNr Then
                Return
            End If
            _AnsprechNr = value
            OnPropertyChanged(AnsprechNrPropertyName)
        End Set
    End Property

    Public Const BaustellenNrPropertyName As String = "BaustellenNr"
    Dim _BaustellenNr As Int32 = 0

    Public Property BaustellenNr() As Int32
        Get
            Return _BaustellenNr
        End Get
        Set(ByVal value As Int32)
            If value = _BaustellenNr Then
                Return
            End If
            _BaustellenNr = value
            OnPropertyChanged(BaustellenNrPropertyName)
        End Set
    End Property

    Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
    ''' <summary>
    ''' Starts as Nothing, so a new record has no edit time until one is assigned.
    ''' </summary>
    Dim _BearbeitetAm As Date? = Nothing

    Public Property BearbeitetAm() As Date?
        Get
            Return _BearbeitetAm
        End Get
        Set(ByVal value As Date?)
            ' With Nothing on either side the nullable comparison yields Nothing, which If treats
            ' as False. Setting Nothing therefore always stores the value and raises
            ' PropertyChanged, even when the field already is Nothing. The other Date? setters
            ' behave the same way.
            If value = _BearbeitetAm Then
                ' This point is reached only when both dates are non-Nothing and have equal ticks.
                ' DateTime equality ignores Kind, so assigning the same instant with a different
                ' Kind is dropped, and the stored Kind stays.
                Return
            End If
            _BearbeitetAm = value
            OnPropertyChanged(BearbeitetAmPropertyName)
        End Set
    End Property

    Public Const BearbeitetVonMaxLen As Integer = 100
    Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
    Dim _BearbeitetVon As String = ""
    Public Property BearbeitetVon() As String
        Get
            Return _BearbeitetVon
        End Get
        Set(ByVal value As String)
            ' Left counts UTF-16 characters and removes no spaces. For example, 99 letters
            ' followed by two spaces become the 99 letters and one space, which is 100 characters.
            Dim temp = Left(If(value, ""), BearbeitetVonMaxLen)
            If String.Equals(temp, _BearbeitetVon) Then
                Return
            End If
            _BearbeitetVon = temp
            OnPropertyChanged(BearbeitetVonPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This limit belongs to Benutzer below, whose setter trims to it.
    ''' </summary>
    Public Const BenutzerMaxLen As Integer = 50
    Public Const BenutzerNrRueckrufPropertyName As String = "BenutzerNrRueckruf"
    Dim _BenutzerNrRueckruf As Int32 = 0

    Public Property BenutzerNrRueckruf() As Int32
        Get
            Return _BenutzerNrRueckruf
        End Get
        Set(ByVal value As Int32)
            If value = _BenutzerNrRueckruf Then
                Return
            End If
            _BenutzerNrRueckruf = value
            OnPropertyChanged(BenutzerNrRueckrufPropertyName)
        End Set
    End Property

    Public Const BenutzerNummerPropertyName As String = "BenutzerNummer"
    Dim _BenutzerNummer As Int32 = 0

    Public Property BenutzerNummer() As Int32
        Get
            Return _BenutzerNummer
        End Get
        Set(ByVal value As Int32)
            If value = _BenutzerNummer Then
                Return
            End If
            _BenutzerNummer = value
            OnPropertyChanged(BenutzerNummerPropertyName)
        End Set
    End Property

    Public Const BenutzerPropertyName As String = "Benutzer"
    Dim _Benutzer As String = ""
    Public Property Benutzer() As String
        Get
            Return _Benutzer
        End Get
        Set(ByVal value As String)
            ' No setter in this class copies Benutzer into BenutzerNummer or BenutzerNrRueckruf,
            ' or checks it against them; each of the three is stored and reported on its own.
            Dim temp = Left(If(value, ""), BenutzerMaxLen)
            If String.Equals(temp, _Benutzer) Then
                Return
            End If
            _Benutzer = temp
            OnPropertyChanged(BenutzerPropertyName)
        End Set
    End Property

    Public Const CallGUIDMaxLen As Integer = 36
    Public Const CallGUIDPropertyName As String = "CallGUID"
    Dim _CallGUID As String = ""
    Public Property CallGUID() As String
        Get
            Return _CallGUID
        End Get
        Set(ByVal value As String)
            ' CallGUID and AnruflisteGUID are separate fields with separate events. Setting one
            ' never changes or notifies the other, even when both receive the same text.
            Dim temp = Left(If(value, ""), CallGUIDMaxLen)
            If String.Equals(temp, _CallGUID) Then
                Return
            End If
            _CallGUID = temp
            OnPropertyChanged(CallGUIDPropertyName)
        End Set
    End Property

    Public Const DatumPropertyName As String = "Datum"
    Dim _Datum As Date? = Nothing

    Public Property Datum() As Date?
        Get
            Return _Datum
        End Get
        Set(ByVal value As Date?)
            ' The comparison includes the time of day down to the tick. The same calendar day with
            ' a different time therefore counts as a change and raises the event.
            If value = _Datum Then
                Return
            End If
            _Datum = value
            OnPropertyChanged(DatumPropertyName)
        End Set
    End Property

    Public Const DatumRueckrufPropertyName As String = "DatumRueckruf"
    Dim _DatumRueckruf As Date? = Nothing

    Public Property DatumRueckruf() As Date?
        Get
            Return _DatumRueckruf
        End Get
        Set(ByVal value As Date?)
            ' No ordering against Datum is enforced, so a callback date earlier than Datum is
            ' stored exactly as given.
            If value = _DatumRueckruf Then
                Return
            End If
            _DatumRueckruf = value
            OnPropertyChanged(DatumRueckrufPropertyName)
        End Set
    End Property

    Public Const ErstelltAmPropertyName As String = "ErstelltAm"
    Dim _ErstelltAm As Date? = Nothing

    Public Property ErstelltAm() As Date?
        Get
            Return _ErstelltAm
        End Get
        Set(ByVal value As Date?)
            ' ErstelltAm and BearbeitetAm are set independently; neither setter fills in or checks
            ' the other.
            If value = _ErstelltAm Then
                Return
            End If
            _ErstelltAm = value
            OnPropertyChanged(ErstelltAmPropertyName)
        End Set
    End Property

    Public Const ErstelltVonMaxLen As Integer = 100
    Public Const ErstelltVonPropertyName As String = "ErstelltVon"
    Dim _ErstelltVon As String = ""
    Public Property ErstelltVon() As String
        Get
            Return _ErstelltVon
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), ErstelltVonMaxLen)
            If String.Equals(temp, _ErstelltVon) Then
                Return
            End If
            _ErstelltVon = temp
            OnPropertyChanged(ErstelltVonPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Only the first character is kept; Nothing or "" leaves "".
    ''' </summary>
    Public Const KundenArtMaxLen As Integer = 1
    Public Const KundenArtPropertyName As String = "KundenArt"
    Dim _KundenArt As String = ""
    Public Property KundenArt() As String
        Get
            Return _KundenArt
        End Get
        Set(ByVal value As String)
            ' With a cap of 1, "AB" and "AC" both become "A". Changing from one to the other
            ' therefore stores nothing new and raises no event.
            Dim temp = Left(If(value, ""), KundenArtMaxLen)
            If String.Equals(temp, _KundenArt) Then
                Return
            End If
            _KundenArt = temp
            OnPropertyChanged(KundenArtPropertyName)
        End Set
    End Property

    Public Const KundenNameOrtMaxLen As Integer = 200
    Public Const KundenNameOrtPropertyName As String = "KundenNameOrt"
    Dim _KundenNameOrt As String = ""
    Public Property KundenNameOrt() As String
        Get
            Return _KundenNameOrt
        End Get
        Set(ByVal value As String)
            ' This setter uses the constant, so changing KundenNameOrtMaxLen also changes the trim
            ' length.
            Dim temp = Left(If(value, ""), KundenNameOrtMaxLen)
            If String.Equals(temp, _KundenNameOrt) Then
                Return
            End If
            _KundenNameOrt = temp
            OnPropertyChanged(KundenNameOrtPropertyName)
        End Set
    End Property

    Public Const KundenNrMaxLen As Integer = 7
    Public Const KundenNrPropertyName As String = "KundenNr"
    Dim _KundenNr As String = ""
    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(ByVal value As String)
            ' Seven characters at most, so "12345678" is stored as "1234567". Characters are not
            ' checked for digits, and leading zeros or spaces stay as given.
            Dim temp = Left(If(value, ""), KundenNrMaxLen)
            If String.Equals(temp, _KundenNr) Then
                Return
            End If
            _KundenNr = temp
            OnPropertyChanged(KundenNrPropertyName)
        End Set
    End Property

    Public Const NotizPropertyName As String = "Notiz"
    Dim _Notiz As String = ""
    Public Property Notiz() As String
        Get
            Return _Notiz
        End Get
        Set(ByVal value As String)
            ' There is no length limit here; only Nothing is mapped to "".
            Dim temp = If(value, "")
            ' Because nothing is cut, the comparison covers the whole text. A change in only the
            ' last character of a long note still raises the event.
            If String.Equals(temp, _Notiz) Then
                Return
            End If
            _Notiz = temp
            OnPropertyChanged(NotizPropertyName)
        End Set
    End Property

    Public Const ProjektNrMaxLen As Integer = 8
    Public Const ProjektNrPropertyName As String = "ProjektNr"
    Dim _ProjektNr As String = ""
    Public Property ProjektNr() As String
        Get
            Return _ProjektNr
        End Get
        Set(ByVal value As String)
            ' Whitespace is not removed before the cut. For example, " 12345678" (nine characters)
            ' keeps its leading space and loses its last digit, becoming " 1234567".
            Dim temp = Left(If(value, ""), ProjektNrMaxLen)
            If String.Equals(temp, _ProjektNr) Then
                Return
            End If
            _ProjektNr = temp
            OnPropertyChanged(ProjektNrPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Dim _RecordNr As Int32 = 0

    Public Property RecordNr() As Int32
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Int32)
            If value = _RecordNr Then
                Return
            End If
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const ReparaturNrMaxLen As Integer = 8
    Public Const ReparaturNrPropertyName As String = "ReparaturNr"
    Dim _ReparaturNr As String = ""
    Public Property ReparaturNr() As String
        Get
            Return _ReparaturNr
        End Get
        Set(ByVal value As String)
            ' ReparaturNr has the same cap of 8 as ProjektNr but uses its own constant. Changing
            ' one constant leaves the other field's length as it is.
            Dim temp = Left(If(value, ""), ReparaturNrMaxLen)
            If String.Equals(temp, _ReparaturNr) Then
                Return
            End If
            _ReparaturNr = temp
            OnPropertyChanged(ReparaturNrPropertyName)
        End Set
    End Property

    Public Const StatusMaxLen As Integer = 50
    Public Const StatusPropertyName As String = "Status"
    Dim _Status As String = ""
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            ' Status is free text. No list of allowed values is enforced, so any string is kept
            ' after the 50-character cut.
            Dim temp = Left(If(value, ""), StatusMaxLen)
            If String.Equals(temp, _Status) Then
                Return
            End If
            _Status = temp
            OnPropertyChanged(StatusPropertyName)
        End Set
    End Property

    Public Const TelefonNummerMaxLen As Integer = 20
    Public Const TelefonNummerPropertyName As String = "TelefonNummer"
    Dim _TelefonNummer As String = ""
    Public Property TelefonNummer() As String
        Get
            Return _TelefonNummer
        End Get
        Set(ByVal value As String)
            ' A 25-character number keeps only its first 20 characters.
            Dim temp = Left(If(value, ""), TelefonNummerMaxLen)
            If String.Equals(temp, _TelefonNummer) Then
                Return
            End If
            _TelefonNummer = temp
            OnPropertyChanged(TelefonNummerPropertyName)
        End Set
    End Property

    Public Const TelNrBenutzerMaxLen As Integer = 20
    Public Const TelNrBenutzerPropertyName As String = "TelNrBenutzer"
    Dim _TelNrBenutzer As String = ""
    Public Property TelNrBenutzer() As String
        Get
            Return _TelNrBenutzer
        End Get
        Set(ByVal value As String)
            ' Characters are kept exactly as given. "012 345" and "012345" are different values,
            ' and switching between them raises the event.
            Dim temp = Left(If(value, ""), TelNrBenutzerMaxLen)
            If String.Equals(temp, _TelNrBenutzer) Then
                Return
            End If
            _TelNrBenutzer = temp
            OnPropertyChanged(TelNrBenutzerPropertyName)
        End Set
    End Property

    Public Const TitelMaxLen As Integer = 50
    Public Const TitelPropertyName As String = "Titel"
    Dim _Titel As String = ""
    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            ' Titel is cut to 50 characters here but to 20 in Ansprechpartner. The same text
            ' copied from this record to a contact person can therefore lose characters 21 to 50.
            Dim temp = Left(If(value, ""), TitelMaxLen)
            If String.Equals(temp, _Titel) Then
                Return
            End If
            _Titel = temp
            OnPropertyChanged(TitelPropertyName)
        End Set
    End Property

End Class
End Namespace
