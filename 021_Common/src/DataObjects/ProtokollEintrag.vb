' Binds one protocol row: a check-out record, the record before it, the device, the employees and
' the project, plus read-only texts formatted from them. The setters of Auslagerung,
' AuslagerungVorher and MitarbVorher move a PropertyChanged handler from the old object to the new
' one. These handlers raise notifications for the formatted texts when CheckIn, CheckOut or Name1
' changes underneath. Gerät, Mitarb and Projekt are stored without such a subscription.
Imports BaseDataAccess

Namespace DataObjects
    Public Class ProtokollEintrag
        Inherits Common.VB.Classes.PropertyChangedBase

        Public Sub New()

        End Sub

        Public Const AusgelagertAmPropertyName As String = "AusgelagertAm"
        Public ReadOnly Property AusgelagertAm As String
            Get
                ' Formats as two-digit day, month and year followed by the time in parentheses,
                ' and shows keine Infos when CheckOut is empty. A Nothing Auslagerung throws.
                Return If(Auslagerung.CheckOut.HasValue, Auslagerung.CheckOut.Value.ToString("dd.MM.yy (HH:mm)"), "keine Infos")
            End Get
        End Property

        Public Const AuslagerungPropertyName As String = "Auslagerung"
        Private _Auslagerung As GeräteVerwaltung
        Public Property Auslagerung As GeräteVerwaltung
            Get
                Return _Auslagerung
            End Get
            Set(value As GeräteVerwaltung)

                ' Unhooking the old record first stops a replaced record from raising
                ' AusgelagertAm and EingelagertAm on this entry and from holding a reference to it
                ' through the handler.
                If Not IsNothing(_Auslagerung) Then
                    RemoveHandler _Auslagerung.PropertyChanged, AddressOf Evt_Auslagerung_PropertyChanged
                End If

                _Auslagerung = value

                If Not IsNothing(_Auslagerung) Then
                    AddHandler _Auslagerung.PropertyChanged, AddressOf Evt_Auslagerung_PropertyChanged
                End If

                OnPropertyChanged(AuslagerungPropertyName)
                OnPropertyChanged()
            End Set
        End Property

        Public Const AuslagerungVorherPropertyName As String = "AuslagerungVorher"
        Private _AuslagerungVorher As GeräteVerwaltung
        Public Property AuslagerungVorher As GeräteVerwaltung
            Get
                Return _AuslagerungVorher
            End Get
            Set(value As GeräteVerwaltung)

                ' Same handler swap as Auslagerung, here feeding MitarbVorherAusgabeAn.
                If Not IsNothing(_AuslagerungVorher) Then
                    RemoveHandler _AuslagerungVorher.PropertyChanged, AddressOf Evt_AuslagerungVorher_PropertyChanged
                End If

                _AuslagerungVorher = value

                If Not IsNothing(_AuslagerungVorher) Then
                    AddHandler _AuslagerungVorher.PropertyChanged, AddressOf Evt_AuslagerungVorher_PropertyChanged
                End If

                OnPropertyChanged(AuslagerungVorherPropertyName)
                OnPropertyChanged()
            End Set
        End Property

        Public Const EingelagertAmPropertyName As String = "EingelagertAm"
        Public ReadOnly Property EingelagertAm As String
            Get
                ' Same format as AusgelagertAm, taken from CheckIn, so a record without CheckIn
                ' shows keine Infos.
                Return If(Auslagerung.CheckIn.HasValue, Auslagerung.CheckIn.Value.ToString("dd.MM.yy (HH:mm)"), "keine Infos")
            End Get
        End Property
        Public Const GerätPropertyName As String = "Gerät"
        Public Property Gerät As Gerät
            Get
                Return _Gerät
            End Get
            Set(value As Gerät)
                _Gerät = value
                OnPropertyChanged(GerätPropertyName)
            End Set
        End Property
        Private _Gerät As Gerät
        Public Const MitarbPropertyName As String = "Mitarb"
        Public Property Mitarb As Mitarbeiter
            Get
                Return _Mitarb
            End Get
            Set(value As Mitarbeiter)
                _Mitarb = value
                OnPropertyChanged(MitarbPropertyName)
            End Set
        End Property
        Private _Mitarb As Mitarbeiter
        Public Const MitarbVorherPropertyName As String = "MitarbVorher"
        Public Property MitarbVorher As Mitarbeiter
            Get
                Return _MitarbVorher
            End Get
            Set(value As Mitarbeiter)

                ' MitarbVorher is subscribed because its Name1 is part of MitarbVorherAusgabeAn.
                If Not IsNothing(_MitarbVorher) Then
                    RemoveHandler _MitarbVorher.PropertyChanged, AddressOf Evt_MitarbVorher_PropertyChanged
                End If

                _MitarbVorher = value

                If Not IsNothing(_MitarbVorher) Then
                    AddHandler _MitarbVorher.PropertyChanged, AddressOf Evt_MitarbVorher_PropertyChanged
                End If

                OnPropertyChanged(MitarbVorherPropertyName)
                OnPropertyChanged()
            End Set
        End Property
        Public Const MitarbVorherAusgabeAnPropertyName As String = "MitarbVorherAusgabeAn"
        ''' <summary>
        ''' Combines Name1 of MitarbVorher with the previous record's CheckOut.
        ''' Evt_AuslagerungVorher_PropertyChanged and Evt_MitarbVorher_PropertyChanged keep it
        ''' refreshed.
        ''' </summary>
        Public ReadOnly Property MitarbVorherAusgabeAn As String
            Get
                ' One space separates the name from the
                ' date. A Nothing MitarbVorher or AuslagerungVorher throws here.
                Return $"{MitarbVorher.Name1}" & If(AuslagerungVorher.CheckOut.HasValue, $" {AuslagerungVorher.CheckOut.Value.ToString("dd.MM.yy (HH:mm)")}", "")
            End Get
        End Property
        Private _MitarbVorher As Mitarbeiter
        Public Const ProjektPropertyName As String = "Projekt"
        Public Property Projekt As Projekt
            Get
                Return _Projekt
            End Get
            Set(value As Projekt)
                _Projekt = value
                OnPropertyChanged(ProjektPropertyName)
            End Set
        End Property
        Private _Projekt As Projekt
        Private Sub Evt_AuslagerungVorher_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            ' An empty or Nothing property name, which signals that all properties changed, also
            ' refreshes the text.
            If e.PropertyName = "CheckOut" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(MitarbVorherAusgabeAnPropertyName)
            End If
        End Sub
        Private Sub Evt_Auslagerung_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            ' CheckIn maps to EingelagertAm and CheckOut to AusgelagertAm; an empty name raises
            ' both.
            If e.PropertyName = "CheckIn" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(EingelagertAmPropertyName)
            End If
            If e.PropertyName = "CheckOut" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(AusgelagertAmPropertyName)
            End If
        End Sub
        Private Sub Evt_MitarbVorher_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            ' Only Name1 of the previous employee appears in MitarbVorherAusgabeAn, so changes to
            ' its other properties are ignored.
            If e.PropertyName = "Name1" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(MitarbVorherAusgabeAnPropertyName)
            End If
        End Sub
    End Class
End Namespace
