' Describes WinBZP's printable reports to the report base class. Each class tells the base which
' formula section it belongs to, which default layout file to offer, and which XML file to load
' when none is given. The project overview is abstract, and its A4 and A3 subclasses only supply
' Format. That value feeds both the section name and the layout file name. The yearly workload
' report takes its module number from ModulCollection instead of Modul.
Imports System.IO
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinBZP.Projektuebersicht
    ''' <summary>
    ''' WinBZP's project overview (project timeline with crews and resources), printed from the XML that WinBZP writes, in A4
    ''' (module 1001) or A3 (1002).
    ''' </summary>
    Public MustInherit Class ReportWinBZP_Projektuebersicht
        Inherits LLReportBaseClass

        Protected MustOverride ReadOnly Property Format As String

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                ' No separator precedes Modul. For example, Format "A4" yields "WinBZP
                ' Projektuebersicht_A4 WinReport" followed directly by Modul's text.
                Return "WinBZP Projektuebersicht_" & Format & " WinReport" & Modul
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                ' A single entry, numbered 1 and named "Standard", points at e.g.
                ' WinBZP\Projektuebersicht_A3.lst for A3 and carries the same section as above.
                Return New List(Of ReportFile) From {New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinBZP\Projektuebersicht_" & Format & ".lst"), True, Modul, FormulaSection)}
            End Get
        End Property

        Public Overrides Function GetDefaultXML() As String
            ' Both formats read the same XML file; only the layout file differs between them.
            Return Path.Combine(DefaultXMLFilePath, "WinBZP\Projektuebersicht.xml")
        End Function
    End Class

    Public Class ReportWinBZP_Projektuebersicht_A4
        Inherits ReportWinBZP_Projektuebersicht
        Protected Overrides ReadOnly Property Format As String = "A4"
    End Class

    Public Class ReportWinBZP_Projektuebersicht_A3
        Inherits ReportWinBZP_Projektuebersicht
        Protected Overrides ReadOnly Property Format As String = "A3"
    End Class
End Namespace

Namespace Classes.Reports.WinBZP
    ''' <summary>
    ''' WinBZP's yearly workload overview (module 1003), printed from the XML that WinBZP writes (AuslastungJahresuebersicht).
    ''' </summary>
    Public Class ReportWinBZP_AuslastungJahresuebersicht
        Inherits LLReportBaseClass

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinBZP AuslastungJahresuebersicht WinReport" & ModulCollection.ModulWinBZP_AuslastungJahresuebersicht
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                Return New List(Of ReportFile) From {New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinBZP\AuslastungJahresuebersicht.lst"), True, ModulCollection.ModulWinBZP_AuslastungJahresuebersicht, FormulaSection)}
            End Get
        End Property

        Public Overrides Function GetDefaultXML() As String
            Return Path.Combine(DefaultXMLFilePath, "WinBZP\AuslastungJahresuebersicht.xml")
        End Function
    End Class
End Namespace
