' Registers the report for the running-projects view of the ChefInfoSystem module with its base
' class. It supplies one default layout entry, the formula section key that entry is filed under,
' and the default XML data file path. Both paths are built on base-class folder roots, so moving
' those roots moves these files too.
Imports System.IO
Imports Common.Produkt.Modul
Imports WinReport.LLFunctions
Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes.LL

Namespace Classes.Reports.ChefInfoSystem

    Public Class ReportChefInfoSystem_LaufendeProjekte
        Inherits LLReportBaseClass
#Region "Properties"

        Private _FormulaDefaultEntries As List(Of ReportFile)
        ''' <summary>
        ''' Built on first read and cached, so every later read returns the same list instance. Its
        ''' single entry has id 1 and uses this class's FormulaSection.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)

                    _FormulaDefaultEntries.Add(New ReportFile(1,
                                                              "Standard",
                                                              Path.Combine(DefaultReportFilePath, "ChefInfoSystem\LaufendeProjekte.lst"),
                                                              True,
                                                              ReportBaseClass.ModulCollection.ModulChefInfoSystem_LaufendeProjekte,
                                                              FormulaSection))

                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "ChefInfoSystem LaufendeProjekte WinReport" & ReportBaseClass.ModulCollection.ModulChefInfoSystem_LaufendeProjekte
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()

        End Sub


#Region "LL"

        Public Overrides Function GetDefaultXML() As String
            Return Path.Combine(DefaultXMLFilePath, "ChefInfoSystem\LaufendeProjekte.xml")
        End Function

#End Region

    End Class

End Namespace
