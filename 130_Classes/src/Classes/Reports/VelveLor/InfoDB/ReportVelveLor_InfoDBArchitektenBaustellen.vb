' Declares the InfoDB report for the ArchitektenBaustellen area, with one default "Standard"
' formula entry that has no file path.
Option Explicit On
Option Strict Off

Namespace Classes.Reports.VelveLor.InfoDB
Public Class ReportVelveLor_InfoDBArchitektenBaustellen
  Inherits ReportVelvelor_InfoDBBaseClass

  Public Overrides ReadOnly Property Bereich As Global.Common.VB.Data.Entities.EnumInfoDBBereich
    Get
      Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.ArchitektenBaustellen
    End Get
  End Property

  Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

  Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
    Get
      If IsNothing(_FormulaDefaultEntries) Then
        _FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
        ' A single entry numbered 1, created the first time the property is read and reused
        ' afterwards; the empty string leaves it without a template path.
        _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBArchitektenBaustellen, FormulaSection))
      End If
      Return _FormulaDefaultEntries
    End Get
  End Property
  Public Overrides ReadOnly Property FormulaSection As String
    Get
      ' The section name joins fixed text with the module constant, the same constant that the
      ' default entry uses.
      Return "VelveLor InfoDBArchitektenBaustellen WinReport" & ModulCollection.ModulVelveLor_InfoDBArchitektenBaustellen
    End Get
  End Property


End Class
End Namespace
