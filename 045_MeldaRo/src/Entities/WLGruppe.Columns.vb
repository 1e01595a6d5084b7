' Holds one WLGruppe record as plain auto-properties with no logic or validation, so whatever a
' caller assigns is kept as given. On a new instance the String members start as Nothing, the
' Boolean flags as False and the Decimal and Short members as zero.
Option Explicit On
Option Infer Off

Namespace Entities
  ''' <summary>
  ''' POCO-Entity-Class for WLGruppe
  ''' </summary>
  <Serializable>
  Partial Public Class WLGruppe

#Region "Properties"

    ''' <summary>
    ''' Aufschlag and UV_Aufschlagsfaktor are Decimal, so fractional values keep exact decimal
    ''' digits rather than binary floating-point rounding.
    ''' </summary>
    Public Property Aufschlag As Decimal

    Public Property Beschreibung As String

    Public Property Bilanzkonto As String

    Public Property Diverseskonto As Decimal

    Public Property Durchschnittspreis As Boolean

    Public Property Festpreis As Boolean

    Public Property Festpreiskonto As Decimal

    Public Property Fibunr As String

    Public Property Funktionstexte As Boolean

    Public Property Gutschrkonto As Decimal

    Public Property Kommission As Decimal

    Public Property Langtext As Boolean

    Public Property Rechenkonto As Decimal

    ''' <summary>
    ''' Rhythmus is a Short, so only values from -32768 to 32767 fit.
    ''' </summary>
    Public Property Rhythmus As Short

    Public Property Strukturgruppe As String

    Public Property Text As String

    Public Property Text2 As String

    Public Property Text3 As String

    Public Property UeberschrAnz1 As Boolean

    Public Property UeberschrAnz2 As Boolean

    Public Property UeberschrAnz3 As Boolean

    Public Property UeberschrTxt1 As String

    Public Property UeberschrTxt2 As String

    Public Property UeberschrTxt3 As String

    Public Property Ust_sollkonto As Decimal

    Public Property Ust_habenkonto As Decimal

    Public Property UV_Aufschlagsfaktor As Decimal

    Public Property Verfuegungskonto As Decimal

    Public Property VKonto_ext As Decimal

    Public Property WertePruefen As Boolean

#End Region

  End Class
End Namespace
