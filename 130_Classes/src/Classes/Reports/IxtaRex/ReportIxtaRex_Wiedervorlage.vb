' Report definition that supplies its formula section name, two default templates and an XML data
' file, and turns that XML into a data source for the report. GetFields reads the first Gesamt
' element of the file named by the XML property into a Classes.Gesamt object. It then wraps that
' object in a one-item list for ObjectDataProvider.
Imports evrilix.Reporting
Imports evrilix.Reporting.DataProviders
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex
    Public Class ReportIxtaRex_Wiedervorlage : Inherits LLReportBaseClass

#Region "Report Properties"

        Public Overrides ReadOnly Property FormulaSection() As String
            Get
                Return "IxtaRex Wiedervorlage WinReport" & ReportBaseClass.ModulCollection.ModulIxtaRex_Wiedervorlage
            End Get
        End Property

        Private _FormulaDefaultEntries As List(Of ReportFile)
        ''' <summary>
        ''' Built on first access and then cached, so each call returns the same list. Its two
        ''' entries, numbered 1 and 2, point to the portrait and landscape template files under the
        ''' default report folder.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Hochformat", Path.Combine(Me.DefaultReportFilePath, "IxtaRex\Wiedervorlage.lst"), True, ReportBaseClass.ModulCollection.ModulIxtaRex_Wiedervorlage, Me.FormulaSection))
                    _FormulaDefaultEntries.Add(New ReportFile(2, "Querformat", Path.Combine(Me.DefaultReportFilePath, "IxtaRex\WiedervorlageQuer.lst"), True, ReportBaseClass.ModulCollection.ModulIxtaRex_Wiedervorlage, Me.FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

#End Region

        Public Overrides Function GetDefaultXML() As String
            Return Path.Combine(Me.DefaultXMLFilePath, "IxtaRex\Wiedervorlage.xml")
        End Function

        ''' <summary> Return fields and data for templates that support it. Return Nothing if not. </summary>
        Public Overrides Function GetFields() As Object
            ' Any failure, such as a missing file or malformed XML, is shown in an error dialog
            ' and Nothing is returned, as the summary allows.
            Try
                Dim xElem = (From e In XDocument.Load(Me.XML).Descendants("Gesamt")).FirstOrDefault
                Dim objGesamt As New Classes.Gesamt
                objGesamt.FromXElem(xElem)
                Dim listGesamt As New List(Of Classes.Gesamt)
                listGesamt.Add(objGesamt)
                Return New ObjectDataProvider(listGesamt, 10) With {.FlattenStructure = False}
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
