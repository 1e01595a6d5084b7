' Defines three plain row classes for work assignment data, plus the A3 variant of the WinPlaner
' Arbeitseinteilung report, which builds on ReportWinPlaner_ArbeitseinteilungBaseClass. The report
' supplies its section key, one default layout and a default XML path. In export mode it replaces
' the base layout with a sibling "_PDFExport" file when such a file exists.
Imports System.IO
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinPlaner.Arbeitseinteilung
''' <summary>
''' All values are plain text. Dauer is kept as a string, not as a number or a time span.
''' </summary>
Public Class Fahrzeug
    Property PrjNr As String            '(text 20)
    Property FahrzeugBezeichnung As String      '(text 20)
    Property Dauer As String            '(text 20)

End Class

Public Class Mitarbeiter
    Property PrjNr As String            '(text 20)
    Property Name As String             '(text 50)
    Property Nummer As String
    Property Dauer As String
    ''' <summary>
    ''' BL and TL are independent flags. Nothing here prevents both from being set on one employee.
    ''' </summary>
    Property BL As Boolean
    Property TL As Boolean


End Class

Public Class Projekt
    Property PrjNr As String            '(text 20)
    Property StdPrj As Boolean          '(bit 32)
    Property Suchbegriff As String      '(text 50)
    Property Notizen As String          '(text 400) 
    Property Infotext As String         '(text 400) 
    Property PrjStart As String           '(Date/Zeit Telerik Control als DateFormat)

End Class


Public Class ReportWinPlaner_Arbeitseinteilung_A3
    Inherits ReportWinPlaner_ArbeitseinteilungBaseClass

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            Return "WinPlaner Arbeitseinteilung_A3 WinReport" & ModulCollection.ModulWinPlaner_Arbeitseinteilung_A3
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_A3.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_A3, FormulaSection))
            End If

            Return _FormulaDefaultEntries
        End Get

    End Property

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    Public Overrides Function GetDefaultXML() As String
        ' Uses Arbeitseinteilung.xml without the _A3 suffix, unlike the layout file.
        Return Path.Combine(DefaultXMLFilePath, "WinPlaner\Arbeitseinteilung.xml")
    End Function

    ''' <summary>
    ''' Starts from the base class choice, so whatever the base returns is kept unchanged outside
    ''' export mode.
    ''' </summary>
    Public Overrides Function GetDefaultReportFile() As String
        Dim result = MyBase.GetDefaultReportFile()

        If Modus = ModusCollection.ModusExport Then
            ' LastIndexOf finds the position of the final dot, and Left keeps everything before
            ' it, so "X\Arbeitseinteilung_A3.lst" becomes "X\Arbeitseinteilung_A3_PDFExport.lst".
            ' The path must contain a dot: with none, the index is -1 and Left rejects the
            ' negative length.
            Dim defaultFileExport As String = Left(result, result.LastIndexOf("."c)) & "_PDFExport.lst"
            ' If no export layout file exists, the normal layout is kept, so the export variant is
            ' optional.
            If System.IO.File.Exists(defaultFileExport) Then
                result = defaultFileExport
            End If
        End If

        Return result

    End Function

End Class

End Namespace
