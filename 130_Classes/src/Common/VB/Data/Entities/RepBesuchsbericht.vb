' Holds one visit report as a set of change-notifying properties that fulfil the IBesuchsbericht
' contract. Each setter first normalizes the incoming value: strings turn Nothing into an empty
' string, and some are also cut to a maximum length. It then compares the result with the backing
' field. Only when they differ does it store the value and call OnPropertyChanged from
' PropertyChangedBase with the property's name. The public name and length constants let callers
' refer to properties and limits without repeating literals.
Imports Common.VB
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities

    Public Class RepBesuchsbericht
        Inherits PropertyChangedBase
        Implements IBesuchsbericht

        ''' <summary>
        ''' Each PropertyName constant holds the exact string passed to OnPropertyChanged for its
        ''' property, so listeners can filter notifications by comparing against it.
        ''' </summary>
        Public Const AngelegtAmPropertyName As String = "AngelegtAm"
        Private _AngelegtAm As Date? = Nothing

        Public Const AngelegtVonPropertyName As String = "AngelegtVon"
        Private _AngelegtVon As String = ""
        ''' <summary>
        ''' AngelegtVon is cut to at most 100 characters before it is compared and stored.
        ''' </summary>
        Public Const AngelegtVonMaxLen As Integer = 100

        Public Const MitarbeiterPropertyName As String = "Mitarbeiter"
        Private _Mitarbeiter As String = ""

        Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
        Private _BearbeitetAm As Date? = Nothing

        Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
        Private _BearbeitetVon As String = ""
        Public Const BearbeitetVonMaxLen As Integer = 100

        Public Const ErfassungsdatumPropertyName As String = "Erfassungsdatum"
        Private _Erfassungsdatum As Date? = Nothing

        Public Const InformationPropertyName As String = "Information"
        Private _Information As String = ""

        Public Const NotizenPropertyName As String = "Notizen"
        Private _Notizen As String = ""

        Public Const NurUebernahmePropertyName As String = "NurUebernahme"
        Private _NurUebernahme As Boolean = False

        Public Const RecordNrPropertyName As String = "RecordNr"
        Private _RecordNr As Integer = 0

        Public Const RepNrPropertyName As String = "RepNr"
        Private _RepNr As String = ""
        Public Const RepNrMaxLen As Integer = 8

        Public Const TerminDatumPropertyName As String = "TerminDatum"
        Private _TerminDatum As Date? = Nothing

        Public Const TerminUhrzeitPropertyName As String = "TerminUhrzeit"
        Private _TerminUhrzeit As Date? = Nothing


        Public Property AngelegtAm As Date? Implements IBesuchsbericht.AngelegtAm
            Get
                Return _AngelegtAm
            End Get
            Set(value As Date?)
                ' A Date? comparison yields Nothing when either side is Nothing, and
                ' GetValueOrDefault turns that into False. So whenever the old or new value is
                ' Nothing, the setter stores the value and raises the notification, even when both
                ' are Nothing. Two equal non-null dates give True, and nothing is raised.
                If Not (value = _AngelegtAm).GetValueOrDefault() Then
                    _AngelegtAm = value
                    OnPropertyChanged(AngelegtAmPropertyName)
                End If
            End Set
        End Property


        Public Property AngelegtVon As String Implements IBesuchsbericht.AngelegtVon
            Get
                Return _AngelegtVon
            End Get
            Set(value As String)
                ' If(value, "") maps Nothing to an empty string, so the field is never Nothing.
                ' Left then returns the whole string when it is shorter than the limit, so only
                ' longer input is cut.
                value = Left(If(value, ""), AngelegtVonMaxLen)
                ' String.Equals compares ordinally and case-sensitively, so changing only the
                ' letter case counts as a change and raises the notification.
                If Not String.Equals(value, _AngelegtVon) Then
                    _AngelegtVon = value
                    OnPropertyChanged(AngelegtVonPropertyName)
                End If
            End Set
        End Property


        Public Property Mitarbeiter As String Implements IBesuchsbericht.Mitarbeiter
            Get
                Return _Mitarbeiter
            End Get
            Set(value As String)
                ' Mitarbeiter, Information and Notizen only replace Nothing with an empty string;
                ' they have no length limit.
                value = If(value, "")
                If Not String.Equals(value, _Mitarbeiter) Then
                    _Mitarbeiter = value
                    OnPropertyChanged(MitarbeiterPropertyName)
                End If
            End Set
        End Property


        Public Property BearbeitetAm As Date? Implements IBesuchsbericht.BearbeitetAm
            Get
                Return _BearbeitetAm
            End Get
            Set(value As Date?)
                ' This uses the same Nothing-aware comparison as AngelegtAm, so assigning Nothing
                ' when the value is already Nothing still raises the BearbeitetAm notification.
                If Not (value = _BearbeitetAm).GetValueOrDefault() Then
                    _BearbeitetAm = value
                    OnPropertyChanged(BearbeitetAmPropertyName)
                End If
            End Set
        End Property


        Public Property BearbeitetVon As String Implements IBesuchsbericht.BearbeitetVon
            Get
                Return _BearbeitetVon
            End Get
            Set(value As String)
                ' Like AngelegtVon, BearbeitetVon is cut to 100 characters before the ordinal
                ' comparison.
                value = Left(If(value, ""), BearbeitetVonMaxLen)
                If Not String.Equals(value, _BearbeitetVon) Then
                    _BearbeitetVon = value
                    OnPropertyChanged(BearbeitetVonPropertyName)
                End If
            End Set
        End Property


        Public Property Erfassungsdatum As Date? Implements IBesuchsbericht.Erfassungsdatum
            Get
                Return _Erfassungsdatum
            End Get
            Set(value As Date?)
                If Not (value = _Erfassungsdatum).GetValueOrDefault() Then
                    _Erfassungsdatum = value
                    OnPropertyChanged(ErfassungsdatumPropertyName)
                End If
            End Set
        End Property


        Public Property Information As String Implements IBesuchsbericht.Information
            Get
                Return _Information
            End Get
            Set(value As String)
                value = If(value, "")
                If Not String.Equals(value, _Information) Then
                    _Information = value
                    OnPropertyChanged(InformationPropertyName)
                End If
            End Set
        End Property


        Public Property Notizen As String Implements IBesuchsbericht.Notizen
            Get
                Return _Notizen
            End Get
            Set(value As String)
                value = If(value, "")
                If Not String.Equals(value, _Notizen) Then
                    _Notizen = value
                    OnPropertyChanged(NotizenPropertyName)
                End If
            End Set
        End Property


        Public Property NurUebernahme As Boolean Implements IBesuchsbericht.NurUebernahme
            Get
                Return _NurUebernahme
            End Get
            Set(value As Boolean)
                ' Plain Boolean comparison, so the notification fires only on a real change
                ' between True and False.
                If value <> _NurUebernahme Then
                    _NurUebernahme = value
                    OnPropertyChanged(NurUebernahmePropertyName)
                End If
            End Set
        End Property


        ''' <summary>
        ''' RecordNr has no Implements clause, so it is reachable only through RepBesuchsbericht
        ''' itself and not through IBesuchsbericht.
        ''' </summary>
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                If value <> _RecordNr Then
                    _RecordNr = value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property


        ''' <summary>
        ''' PrjRepNr is backed by _RepNr and is limited by RepNrMaxLen.
        ''' </summary>
        Public Property PrjRepNr As String Implements IBesuchsbericht.PrjRepNr
            Get
                Return _RepNr
            End Get
            Set(value As String)
                ' For example, a 10-character input keeps only its first 8 characters, and only
                ' those 8 are compared with _RepNr and stored.
                value = Left(If(value, ""), RepNrMaxLen)
                If Not String.Equals(value, _RepNr) Then
                    _RepNr = value
                    ' The notification carries the literal "PrjRepNr", not the value of
                    ' RepNrPropertyName ("RepNr"). Listeners must match on "PrjRepNr" to see this
                    ' change.
                    OnPropertyChanged("PrjRepNr")
                End If
            End Set
        End Property


        Public Property TerminDatum As Date? Implements IBesuchsbericht.TerminDatum
            Get
                Return _TerminDatum
            End Get
            Set(value As Date?)
                ' With the Nothing-aware comparison, clearing an already empty TerminDatum still
                ' notifies listeners.
                If Not (value = _TerminDatum).GetValueOrDefault() Then
                    _TerminDatum = value
                    OnPropertyChanged(TerminDatumPropertyName)
                End If
            End Set
        End Property


        Public Property TerminUhrzeit As Date? Implements IBesuchsbericht.TerminUhrzeit
            Get
                Return _TerminUhrzeit
            End Get
            Set(value As Date?)
                ' TerminUhrzeit is a full Date? like TerminDatum, and it uses the same comparison,
                ' so any difference in date or time counts as a change.
                If Not (value = _TerminUhrzeit).GetValueOrDefault() Then
                    _TerminUhrzeit = value
                    OnPropertyChanged(TerminUhrzeitPropertyName)
                End If
            End Set
        End Property


    End Class

End Namespace
