' Configures the WinControl Protokoll report on LLReportBaseClass. Field data comes from the base
' class and gets six relations, each with ProtokollEintrag as the child. GeräteVerwaltung and
' Mitarbeiter are each a parent twice, once through a current key column and once through a
' "Vorher" key column. Gerät and Projekt are each a parent once. Through these relations, each
' protocol entry can reach both linked GeräteVerwaltung rows, its Gerät row, both linked
' Mitarbeiter rows, and its Projekt row.
Imports System.IO
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports.WinControl
Public Class ReportWinControl_Protokoll
    Inherits LLReportBaseClass


    Private _FormulaDefaultEntries As List(Of ReportFile)
    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            ' The list is built once. It reads FormulaSection, which is declared below and
            ' computed on every read, so the declaration order does not matter.
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinControl\Protokoll.lst"), True, ModulCollection.ModulWinControl_Protokoll, FormulaSection))
            End If

            Return _FormulaDefaultEntries
        End Get

    End Property

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            Return "WinControl Protokoll WinReport" & ModulCollection.ModulWinControl_Protokoll
        End Get
    End Property

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    Public Overrides Function GetDefaultXML() As String
        Return Path.Combine(DefaultXMLFilePath, "WinControl\Protokoll.xml")
    End Function

    Public Overrides Function GetFields() As Object
        Try
            Dim result As DataSet = MyBase.GetFields()

            ' Every referenced table and column must exist in the base data. A missing table
            ' yields Nothing and throws, and the catch then discards the whole set.
            Dim currentRelation As New DataRelation("GeräteVerwaltungAuslagerung_ProtokollEintrag", result.Tables("GeräteVerwaltung").Columns("GUID"), result.Tables("ProtokollEintrag").Columns("AuslagerungGUID"))
            result.Relations.Add(currentRelation)

            ' A second relation on the same parent column is allowed because it has its own name
            ' and its own child column. Relations.Add rejects duplicate names, so each name must
            ' stay unique.
            currentRelation = New DataRelation("GeräteVerwaltungAuslagerungVorher_ProtokollEintrag", result.Tables("GeräteVerwaltung").Columns("GUID"), result.Tables("ProtokollEintrag").Columns("AuslagerungVorherGUID"))
            result.Relations.Add(currentRelation)

            ' Adding a relation with default constraints requires unique parent keys (FM_Index
            ' here) and child values that match a parent or are null. Any violation throws while
            ' constraints are enforced.
            currentRelation = New DataRelation("Gerät_ProtokollEintrag", result.Tables("Gerät").Columns("FM_Index"), result.Tables("ProtokollEintrag").Columns("GerätFM_Index"))
            result.Relations.Add(currentRelation)

            currentRelation = New DataRelation("MitarbeiterMitarb_ProtokollEintrag", result.Tables("Mitarbeiter").Columns("Nummer"), result.Tables("ProtokollEintrag").Columns("MitarbNummer"))
            result.Relations.Add(currentRelation)

            ' As with the GeräteVerwaltung pair, the "Vorher" employee column gets its own
            ' relation, so both employees can be resolved for a single entry.
            currentRelation = New DataRelation("MitarbeiterMitarbVorher_ProtokollEintrag", result.Tables("Mitarbeiter").Columns("Nummer"), result.Tables("ProtokollEintrag").Columns("MitarbVorherNummer"))
            result.Relations.Add(currentRelation)

            currentRelation = New DataRelation("Projekt_ProtokollEintrag", result.Tables("Projekt").Columns("PrjRepNr"), result.Tables("ProtokollEintrag").Columns("ProjektPrjRepNr"))
            result.Relations.Add(currentRelation)


            Return result
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            ' A fresh empty DataSet is returned, so the relations added before the failure are
            ' lost together with the data.
            Return New DataSet
        End Try

    End Function

End Class
End Namespace
