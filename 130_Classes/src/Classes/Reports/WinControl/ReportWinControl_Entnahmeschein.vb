' Configures the WinControl Entnahmeschein report on LLReportBaseClass. The default layout is
' EntnahmescheinBarcode.lst, while the default XML is Entnahmeschein.xml. Field data comes from
' the base class with one relation added, from Entnahme.Nr to Geraet.EntnahmeNr, so that each
' Entnahme row leads to its Geraet rows.
Imports System.IO
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports.WinControl
Public Class ReportWinControl_Entnahmeschein
    Inherits LLReportBaseClass


    Public Overrides ReadOnly Property FormulaSection As String
        Get
            Return "WinControl Entnahmeschein WinReport" & ModulCollection.ModulWinControl_Entnahmeschein
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                ' The layout name differs from the XML name used in GetDefaultXML. Each path is
                ' combined with its own base folder.
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinControl\EntnahmescheinBarcode.lst"), True, ModulCollection.ModulWinControl_Entnahmeschein, FormulaSection))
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
        Return Path.Combine(DefaultXMLFilePath, "WinControl\Entnahmeschein.xml")
    End Function

    Public Overrides Function GetFields() As Object
        Dim result = New DataSet

        Try
            Dim data As DataSet = MyBase.GetFields()

            ' Adding the relation creates a unique constraint on Entnahme.Nr and a foreign key on
            ' Geraet.EntnahmeNr. Duplicate numbers, or Geraet rows with no matching Entnahme row,
            ' throw, and the catch below handles it.
            Dim currentRelation As New DataRelation("Entnahme_Geraet", data.Tables("Entnahme").Columns("Nr"), data.Tables("Geraet").Columns("EntnahmeNr"))
            data.Relations.Add(currentRelation)

            result = data
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return result
    End Function

End Class
End Namespace
