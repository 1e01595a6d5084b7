' Declares two enums whose members carry German display text through the DescriptionAttribute from
' System.ComponentModel. One filters devices by their defective state. The other picks the time
' criterion for a protocol search.
Imports System.ComponentModel
Imports CommonPlanBZP
Imports Common.VB.Classes
Imports Common.VB.Styles
Imports SQL_DB_Interface
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports ScannerInterface

Namespace Classes
''' <summary>
''' The explicit values 0 to 2 keep each member's integer fixed even if the members are reordered.
''' </summary>
Public Enum EnumGeräteZustandsFilter
    <Description("inkl. defekte Geräte")> InklDefekte = 0
    <Description("nur defekte Geräte")> NurDefekte = 1
    <Description("nur nicht-defekte Geräte")> NurNichtDefekte = 2
End Enum

''' <summary>
''' Kein = 0 is the default value of this enum, so an unset variable means no time criterion.
''' </summary>
Public Enum EnumProtokollZeitKriterium
    <Description("kein zeitliches Suchkriterium")> Kein = 0
    <Description("Ausgabedatum")> AusgabeDatum = 1
    <Description("Rückgabedatum")> RückgabeDatum = 2
    <Description("Nicht verfügbare Geräte")> NichtVerfügbareGeräte = 3
End Enum
End Namespace
