Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Windows
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports.WinPlaner

''' <summary>
''' Monthly absence overview. It extends the template's DataSet with day-existence flags and legend
''' relations for all 31 day columns.
''' </summary>
Public Class ReportWinPlaner_MitarbeiterUebersicht_Monat
  Inherits LLReportBaseClass

#Region "Property FormulaSection"
  Public Overrides ReadOnly Property FormulaSection As String
    Get
      Return "WinPlaner MitarbeiterUebersicht_Monat WinReport" &
              ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Monat
    End Get
  End Property
#End Region 'Property FormulaSection

#Region "Property FormulaDefaultEntries"
  Private _FormulaDefaultEntries As List(Of ReportFile)
  Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
    Get
      If (IsNothing(_FormulaDefaultEntries)) Then
        _FormulaDefaultEntries = New List(Of ReportFile)
        _FormulaDefaultEntries.Add(New ReportFile(1,
                                                  "Standard",
                                                  Path.Combine(DefaultReportFilePath,
                                                               "WinPlaner\MitarbeiterUebersicht_Monat.lst"),
                                                    True,
                                                    ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Monat,
                                                  FormulaSection))
      End If

      Return _FormulaDefaultEntries
    End Get
  End Property
#End Region 'Property FormulaDefaultEntries

#Region "Constructor (1)"
  Public Sub New()
    ' das default-XML-File wird nur benötigt, sollte es kein Formel-eintrag geben, und die Erstellung des Reports soll gleich starten (AppParam "EntryId", siehe ReportBaseClass.InitSimpleParams)
    ' siehe auch code in LlReportBaseClass.FillCmbQuery
    ' hierzu (Zuweisung eines default-XML-Pfades) musste MyParams als Dictionary erzeugt und public gemacht werden
  End Sub
#End Region 'Constructor (1)

#Region "GetDefaultXML"
  Public Overrides Function GetDefaultXML() As String
    Return Path.Combine(DefaultXMLFilePath,
                        "WinPlaner\MitarbeiterUebersicht_Monat.xml")
  End Function
#End Region 'GetDefaultXML

#Region "GetFields"
  Public Overrides Function GetFields() As Object
    Dim objReturn As Object = New DataSet

    Try
      Dim dsResult As DataSet = CType(MyBase.GetFields(), DataSet)

      Dim iMonth As Integer = CInt(dsResult.Tables("Variablen").Rows(0)("Monat"))
      ' Month and year come from the first Variablen row. A month outside 1..12 makes DaysInMonth
      ' throw, and an empty DataSet is returned.
      Dim iDaysInSelMonth As Integer = Date.DaysInMonth(CInt(dsResult.Tables("Variablen").Rows(0)("Jahr")), iMonth)

      ' die Spalten, die einen Zusammenhang zur Legende haben
      ' A) vorbereiten
      For iCount As Integer = 1 To 31
        ' die Spalten, die entscheiden ob ein Wert aus der Legende in einer Tabellen-Spalte im Report erscheint (tage in einem kleineren Monate)
        dsResult.Tables("Fehlzeiten").Columns.Add("Tag_" & iCount.ToString & "_Existiert", GetType(Boolean))
      Next iCount

      ' B) ausfüllen
      For Each dr As DataRow In dsResult.Tables("Fehlzeiten").Rows
        For iDay As Integer = 1 To 31
          ' For example, February 2024 flags days 1 to 29 as existing and days 30 and 31 as not.
          dr("Tag_" & iDay.ToString & "_Existiert") = (iDay <= iDaysInSelMonth)
        Next iDay
      Next dr

      For iCount As Integer = 1 To 31
        ' Each of the 31 columns Tag_1..Tag_31 in Fehlzeiten needs its own relation to
        ' Legende.KuerzelId. By default this creates constraints, so every non-null abbreviation
        ' id must exist in Legende.
        Dim relation As New DataRelation("Legende_Fehlzeiten_" & iCount.ToString,
                                         dsResult.Tables("Legende").Columns("KuerzelId"),
                                         dsResult.Tables("Fehlzeiten").Columns("Tag_" & iCount.ToString))
        dsResult.Relations.Add(relation)
      Next iCount

      objReturn = dsResult

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

    Return objReturn
  End Function
#End Region 'GetFields

End Class

End Namespace
