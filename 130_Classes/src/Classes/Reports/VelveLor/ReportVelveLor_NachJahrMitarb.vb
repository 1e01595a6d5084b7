' Configures the VelveLor NachJahrMitarb report on LLReportBaseClass: a section key, a single
' default layout, a default XML path, and field data taken from the base class with one
' parent-child relation added. The relation links each Lohnwerte row to its Ueberschrift row
' through UeberschriftId, so the data must contain both tables.
Imports System.IO
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports.VelveLor
Public Class ReportVelveLor_NachJahrMitarb
    Inherits LLReportBaseClass

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            Return "VelveLor NachJahrMitarb WinReport" & ModulCollection.ModulVelveLor_NachJahrMitarb
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            ' The list is created lazily once. FormulaSection is read at that moment and stored in
            ' the entry.
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "VelveLor\NachJahrMitarb.lst"), True, ModulCollection.ModulVelveLor_NachJahrMitarb, FormulaSection))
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
        Return Path.Combine(DefaultXMLFilePath, "VelveLor\NachJahrMitarb.xml")
    End Function

    Public Overrides Function GetFields() As Object
        Dim result = New DataSet

        Try
            Dim data As DataSet = MyBase.GetFields()

            ' Adding this relation creates a unique constraint on Ueberschrift.Id and a foreign
            ' key on Lohnwerte.UeberschriftId. Duplicate Ids, or Lohnwerte rows whose
            ' UeberschriftId matches no Ueberschrift row, make Add throw while constraints are
            ' enforced.
            Dim currentRelation As New DataRelation("Ueberschrift_Lohnwerte", data.Tables("Ueberschrift").Columns("Id"), data.Tables("Lohnwerte").Columns("UeberschriftId"))
            data.Relations.Add(currentRelation)

            result = data
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return result
    End Function

End Class
End Namespace
