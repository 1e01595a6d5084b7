' Two import-protocol report classes on LLReportBaseClass. Each supplies a cached single default
' layout entry, a default XML path, and the DataSet loaded by the base GetFields with relations
' added between its tables. The first class links ProjektBlock to MitarbBlock to Lohnwert; the
' second links only MitarbBlock to Lohnwert.
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports.PhotoAppSynchro
  Public Class ReportPhotoAppSynchro_ImportProtokoll
    Inherits LLReportBaseClass

#Region "Fields"

    Private _FormulaDefaultEntries As List(Of ReportFile)

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' The section key is fixed text plus the module constant, and it is also stored in the default
    ''' entry.
    ''' </summary>
    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "PhotoAppSynchro ImportProtokoll WinReport" & ModulCollection.ModulPhotoAppSynchro_ImportProtokoll
      End Get
    End Property
    ''' <summary>
    ''' Created on first read with one entry, numbered 1 and flagged True, pointing at the .lst
    ''' layout under DefaultReportFilePath.
    ''' </summary>
    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of ReportFile)
          _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "PhotoAppSynchro\ImportProtokoll.lst"), True, ModulCollection.ModulPhotoAppSynchro_ImportProtokoll, FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Public Overrides Function GetDefaultXML() As String
      Return IO.Path.Combine(DefaultXMLFilePath, "PhotoAppSynchro\ImportProtokoll.xml")
    End Function
    ''' <summary>
    ''' The base result is cast to DataSet, so it must be one. Each DataRelation is built with
    ''' constraints by default, so the parent ID column must be unique and every non-null child ID
    ''' must have a parent. If that fails, or a table or column is missing, the error is shown and
    ''' an empty DataSet is returned instead of the partial one.
    ''' </summary>
    Public Overrides Function GetFields() As Object

      'Reports befüllen
      Dim lResult = New DataSet
      Try
        Dim lDataSet As DataSet = CType(MyBase.GetFields(), DataSet)

        Dim lDataRelation As DataRelation

        'Suchfelder 1. Ebene
        lDataRelation = New DataRelation("ProjektBlock_MitarbBlock",
                                         lDataSet.Tables("ProjektBlock").Columns("ProjektBlockID"),
                                         lDataSet.Tables("MitarbBlock").Columns("ProjektBlockID"))
        lDataSet.Relations.Add(lDataRelation)
        lDataRelation = New DataRelation("MitarbBlock_Lohnwert",
                                         lDataSet.Tables("MitarbBlock").Columns("MitarbBlockID"),
                                         lDataSet.Tables("Lohnwert").Columns("MitarbBlockID"))
        lDataSet.Relations.Add(lDataRelation)

        lResult = lDataSet
      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      End Try

      Return lResult
    End Function

#End Region

  End Class
  Public Class ReportPhotoAppSynchro_ImportProtokoll_Mitarbeiter
    Inherits LLReportBaseClass

#Region "Fields"

    Private _FormulaDefaultEntries As List(Of ReportFile)

#End Region ' Fields

#Region "Properties"

    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "PhotoAppSynchro ImportProtokoll_Mitarbeiter WinReport" & ModulCollection.ModulPhotoAppSynchro_ImportProtokoll_Mitarbeiter
      End Get
    End Property
    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of ReportFile)
          _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "PhotoAppSynchro\ImportProtokoll_Mitarbeiter.lst"), True, ModulCollection.ModulPhotoAppSynchro_ImportProtokoll_Mitarbeiter, FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Public Overrides Function GetDefaultXML() As String
      Return IO.Path.Combine(DefaultXMLFilePath, "PhotoAppSynchro\ImportProtokoll_Mitarbeiter.xml")
    End Function
    ''' <summary>
    ''' Only the MitarbBlock to Lohnwert relation is added, so the base DataSet does not need
    ''' ProjektBlock. The same constraint and fallback rules apply.
    ''' </summary>
    Public Overrides Function GetFields() As Object

      'Reports befüllen
      Dim lResult = New DataSet
      Try
        Dim lDataSet As DataSet = CType(MyBase.GetFields(), DataSet)

        Dim lDataRelation As DataRelation

        'Suchfelder 1. Ebene
        lDataRelation = New DataRelation("MitarbBlock_Lohnwert",
                                         lDataSet.Tables("MitarbBlock").Columns("MitarbBlockID"),
                                         lDataSet.Tables("Lohnwert").Columns("MitarbBlockID"))
        lDataSet.Relations.Add(lDataRelation)

        lResult = lDataSet
      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      End Try

      Return lResult
    End Function

#End Region ' Methods

  End Class

End Namespace
