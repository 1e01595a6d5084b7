' Time-value sources, each carrying its display text in a Description attribute.
Imports System.ComponentModel

Namespace Common.VB.Data.Entities

    Public Enum EnumZeitwertQuelle
        ''' <summary>
        ''' Keine is 0 and therefore the default, and the members after it number on implicitly.
        ''' </summary>
        <Description("")> [Keine]
        <Description("ZeitApp")> ZeitApp
        ''' <summary>Manuelle Zuordnung.</summary>
        <Description("Manuelle Zuordnung")> Manuell
        <Description("Daten-Aufbereitung")> Aufbereitung
        <Description("Arbeitszeit-App")> Arbeitszeit
        <Description("DachApp")> DachApp
        <Description("Web-Portal")> WebPortal
    End Enum

End Namespace
