Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Settings of the planner for all companies, stored by XPlanerGlobalEinstellungenRepository under DBName "XPlanerGlobal".
    ''' A changed value raises PropertyChanged with its name (the planner saves that setting then).
    ''' </summary>
    Public Class XPlanerGlobalEinstellungen
        Inherits EinstellungenBase

        Private _Letzte_Firma As Integer
        Public Property Letzte_Firma As Integer
            Get
                Return _Letzte_Firma
            End Get
            Set(value As Integer)
                If _Letzte_Firma <> value Then _Letzte_Firma = value : OnPropertyChanged(NameOf(Letzte_Firma))
            End Set
        End Property
        Private _BilderAnzahlAnzeigen As Boolean
        Public Property BilderAnzahlAnzeigen As Boolean
            Get
                Return _BilderAnzahlAnzeigen
            End Get
            Set(value As Boolean)
                If _BilderAnzahlAnzeigen <> value Then _BilderAnzahlAnzeigen = value : OnPropertyChanged(NameOf(BilderAnzahlAnzeigen))
            End Set
        End Property
    End Class
End Namespace
