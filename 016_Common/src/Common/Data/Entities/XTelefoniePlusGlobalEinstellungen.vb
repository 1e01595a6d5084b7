' Holds twelve settings values as properties on an EinstellungenBase subclass: three integers,
' five booleans and four strings. Every setter follows the same steps: for strings, turn Nothing
' into an empty string; compare with the backing field; and only on a real change store the value
' and pass the matching name constant to OnPropertyChanged. Assigning an unchanged value is
' therefore silent. No setter reads or changes another property, so the properties can be assigned
' in any order.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities


    Public Class XTelefoniePlusGlobalEinstellungen
        Inherits EinstellungenBase

#Region "XTelefoniePlusGlobalEinstellungen"
        ''' <summary>
        ''' These constants are the names passed to OnPropertyChanged; each value is spelled exactly
        ''' like its property's name.
        ''' </summary>
        Public Const Letzte_FirmaPropertyName As String = "Letzte_Firma"
        Public Const AmtskennzifferPropertyName As String = "Amtskennziffer"
        Public Const TelefonanlageFiltertAmtskennzifferPropertyName As String = "TelefonanlageFiltertAmtskennziffer"
        Public Const AmtskennzifferWennTelNrZeichenPropertyName As String = "AmtskennzifferWennTelNrZeichen"
        Public Const MediaModeInteractiveVoicePropertyName As String = "MediaModeInteractiveVoice"

        Public Const FensterInVordergrundEingehendeAnrufePropertyName As String = "FensterInVordergrundEingehendeAnrufe"

        Public Const AnruflisteEntgangeneNichtAnzeigenPropertyName As String = "AnruflisteEntgangeneNichtAnzeigen"
        Public Const AnruflisteAnzeigenPropertyName As String = "AnruflisteAnzeigen"
        Public Const AnruflisteAnzahlLetzteAnrufeAnzeigenPropertyName As String = "AnruflisteAnzahlLetzteAnrufeAnzeigen"
        Public Const TapiLinePropertyName As String = "TapiLine"

        Public Const BenutzerNrPropertyName As String = "BenutzerNr"
        ''' <summary>
        ''' The constant's own name differs from its property, but its value "FrmMain_Window"
        ''' matches the property name, so listeners see the property's real name.
        ''' </summary>
        Public Const MainWindowPropertyName As String = "FrmMain_Window"

        ''' <summary>
        ''' Defaults are 0, False and empty strings; the string fields never hold Nothing, because
        ''' the string setters store "" in its place.
        ''' </summary>
        Private _Letzte_Firma As Integer = 0
        Private _Amtskennziffer As String = ""
        Private _TelefonanlageFiltertAmtskennziffer As Boolean = False
        Private _AmtskennzifferWennTelNrZeichen As String = ""
        Private _MediaModeInteractiveVoice As Boolean = False
        Private _FensterInVordergrundEingehendeAnrufe As Boolean = False
        Private _AnruflisteEntgangeneNichtAnzeigen As Boolean = False
        Private _AnruflisteAnzeigen As Boolean = False
        ''' <summary>
        ''' The setter does not enforce a range, so zero and negative counts are stored as given.
        ''' </summary>
        Private _AnruflisteAnzahlLetzteAnrufeAnzeigen As Integer = 0
        Private _TapiLine As String = ""
        Private _BenutzerNr As Integer = 0
        Private _frmMain_Window As String = ""
#End Region

#Region "XTelefoniePlusGlobalEinstellungen"
        Public Property Letzte_Firma As Integer
            Get
                Return _Letzte_Firma
            End Get
            Set
                ' Writing Me._Letzte_Firma or plain _Letzte_Firma refers to the same field; the Me
                ' prefix, used in only some setters, makes no difference.
                If Value = Me._Letzte_Firma Then Return
                _Letzte_Firma = Value
                OnPropertyChanged(Letzte_FirmaPropertyName)
            End Set
        End Property

        Public Property Amtskennziffer As String
            Get
                Return _Amtskennziffer
            End Get
            Set
                ' Example: if Amtskennziffer is "" and Nothing is assigned, newVal becomes "" and
                ' the check below returns without a notification.
                Dim newVal = If(Value, "")
                ' String.Equals compares ordinally and case-sensitively, so a value that differs
                ' only in letter case is stored and notified.
                If String.Equals(newVal, _Amtskennziffer) Then Return
                _Amtskennziffer = newVal
                OnPropertyChanged(AmtskennzifferPropertyName)
            End Set
        End Property

        Public Property TelefonanlageFiltertAmtskennziffer As Boolean
            Get
                Return _TelefonanlageFiltertAmtskennziffer
            End Get
            Set
                ' Booleans notify only on a real flip; setting True twice in a row raises one
                ' notification.
                If Value = Me._TelefonanlageFiltertAmtskennziffer Then Return
                _TelefonanlageFiltertAmtskennziffer = Value
                OnPropertyChanged(TelefonanlageFiltertAmtskennzifferPropertyName)
            End Set
        End Property

        Public Property AmtskennzifferWennTelNrZeichen As String
            Get
                Return _AmtskennzifferWennTelNrZeichen
            End Get
            Set
                ' Nothing is normalised here as well, so this property's getter never returns
                ' Nothing.
                Dim newVal = If(Value, "")
                If String.Equals(newVal, _AmtskennzifferWennTelNrZeichen) Then Return
                _AmtskennzifferWennTelNrZeichen = newVal
                OnPropertyChanged(AmtskennzifferWennTelNrZeichenPropertyName)
            End Set
        End Property

        Public Property MediaModeInteractiveVoice As Boolean
            Get
                Return _MediaModeInteractiveVoice
            End Get
            Set
                If Value = _MediaModeInteractiveVoice Then Return
                _MediaModeInteractiveVoice = Value
                OnPropertyChanged(MediaModeInteractiveVoicePropertyName)
            End Set
        End Property

        Public Property FensterInVordergrundEingehendeAnrufe As Boolean
            Get
                Return _FensterInVordergrundEingehendeAnrufe
            End Get
            Set
                If Value = _FensterInVordergrundEingehendeAnrufe Then Return
                _FensterInVordergrundEingehendeAnrufe = Value
                OnPropertyChanged(FensterInVordergrundEingehendeAnrufePropertyName)
            End Set
        End Property


        Public Property AnruflisteEntgangeneNichtAnzeigen As Boolean
            Get
                Return _AnruflisteEntgangeneNichtAnzeigen
            End Get
            Set
                If Value = _AnruflisteEntgangeneNichtAnzeigen Then Return
                _AnruflisteEntgangeneNichtAnzeigen = Value
                OnPropertyChanged(AnruflisteEntgangeneNichtAnzeigenPropertyName)
            End Set
        End Property

        Public Property AnruflisteAnzeigen As Boolean
            Get
                Return _AnruflisteAnzeigen
            End Get
            Set
                If Value = _AnruflisteAnzeigen Then Return
                _AnruflisteAnzeigen = Value
                OnPropertyChanged(AnruflisteAnzeigenPropertyName)
            End Set
        End Property


        Public Property AnruflisteAnzahlLetzteAnrufeAnzeigen As Integer
            Get
                Return _AnruflisteAnzahlLetzteAnrufeAnzeigen
            End Get
            Set
                ' Example: assigning 10 when 10 is stored returns early; assigning 11 stores it
                ' and notifies once.
                If Value = Me._AnruflisteAnzahlLetzteAnrufeAnzeigen Then Return
                _AnruflisteAnzahlLetzteAnrufeAnzeigen = Value
                OnPropertyChanged(AnruflisteAnzahlLetzteAnrufeAnzeigenPropertyName)
            End Set
        End Property
        ''' <summary>
        ''' Zuletzt ausgewaehlte tapi Line
        ''' </summary>
        Public Property TapiLine As String
            Get
                Return _TapiLine
            End Get
            Set
                ' The normalisation means that clearing the line with Nothing and clearing it with
                ' "" have the same result and raise at most one notification.
                Dim newVal = If(Value, "")
                If String.Equals(newVal, Me._TapiLine) Then Return
                _TapiLine = newVal
                OnPropertyChanged(TapiLinePropertyName)
            End Set
        End Property
        ''' <summary>
        ''' Aktive UserNr
        ''' </summary>
        Public Property BenutzerNr As Integer
            Get
                Return _BenutzerNr
            End Get
            Set
                ' Like the other integer setters, this one accepts any value, including 0 and
                ' negative numbers.
                If Value = _BenutzerNr Then Return
                _BenutzerNr = Value
                OnPropertyChanged(BenutzerNrPropertyName)
            End Set
        End Property
        Public Property FrmMain_Window As String
            Get
                Return _frmMain_Window
            End Get
            Set
                Dim newVal = If(Value, "")
                If String.Equals(newVal, Me._frmMain_Window) Then Return
                _frmMain_Window = newVal
                ' The name passed here comes from MainWindowPropertyName, whose value is the
                ' property name "FrmMain_Window", so the notification name matches the property.
                OnPropertyChanged(MainWindowPropertyName)
            End Set
        End Property

#End Region

    End Class

End Namespace
