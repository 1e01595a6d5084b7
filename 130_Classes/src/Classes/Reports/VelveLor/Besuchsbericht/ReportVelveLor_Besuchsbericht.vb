' Fills a PDF form visit report from database data. Init reads connection settings and a
' project/repair number from the parameter dictionary into a DataAccess object. Print turns them
' into a temporary XML file of form field contents, which the inherited print step then consumes.
' The XML is generated only when no XML path is set already, and afterwards it is deleted and the
' property reset, so every call builds it again. The abstract Reparatur flag is passed through to
' the field definitions; the project variant fixes it to False and supplies eight default PDF
' templates.
Option Explicit On
Option Strict Off

Imports System.IO
Imports Classes.Reports
Imports Common.Reporting
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports LlConstants = evrilix.ListLabel28.LlConstants
Imports LL = evrilix.ListLabel28

Namespace Classes.Reports.VelveLor.Besuchsbericht
  Public MustInherit Class ReportVelvelor_BesuchsberichtBaseClass
    Inherits PDFFormReportBaseClass

    ''' <summary>
    ''' Built anew in Init; FirmenNrRequired and Print both read it, so Init has to run first.
    ''' </summary>
    Public Property DataAccess As DataAccess
    Public Overrides ReadOnly Property FirmenNrRequired As Boolean
      Get
        ' A company number is demanded when the base class asks for one, or when either a SQL
        ' server or a database file path is set on the DataAccess.
        Return MyBase.FirmenNrRequired OrElse (Not String.IsNullOrEmpty(DataAccess.Server) Or Not String.IsNullOrEmpty(DataAccess.DatabasePath))
      End Get
    End Property
    Public Property PrjRepNr As String
    ''' <summary>
    ''' Handed to DefinePDFFormFieldsBesuchsbericht as the repair flag when the XML is written; each
    ''' subclass fixes its value.
    ''' </summary>
    Public MustOverride ReadOnly Property Reparatur As Boolean

    Protected Overrides Sub Init(pParamsDict As Dictionary(Of String, String))
      Dim strValue As String = ""

      Try
        MyBase.Init(pParamsDict)

        ' A missing dictionary key leaves the matching DataAccess setting at its default.
        DataAccess = New DataAccess
        DataAccess.FirmenNr = FirmenNr
        If pParamsDict.TryGetValue("SQLServer", strValue) Then DataAccess.Server = strValue
        If pParamsDict.TryGetValue("SQLUser", strValue) Then DataAccess.User = strValue
        If pParamsDict.TryGetValue("SQLPasswort", strValue) Then DataAccess.Password = strValue
        If pParamsDict.TryGetValue("DatabasePath", strValue) Then DataAccess.DatabasePath = strValue
        ' Without a server name the database is taken as a local file: an absent or empty
        ' SQLServer gives SQLite, anything else gives SQL Server.
        DataAccess.DBType = If(String.IsNullOrEmpty(DataAccess.Server), DataAccess.EnumDBType.SQLite, DataAccess.EnumDBType.SQLServer)
        ' Reset first, so a missing PrjRepNr key yields an empty string instead of a value from an
        ' earlier Init.
        PrjRepNr = "" : If pParamsDict.TryGetValue("PrjRepNr", strValue) Then PrjRepNr = strValue

      Catch ex As Exception
        ' The error is only shown, not rethrown, so settings assigned before the exception stay in
        ' place.
        CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try

    End Sub
    Protected Overrides Function Print() As EnumActionResult
      Dim strXMLFile As String = ""

      ' The function result starts as Error, so any exception caught below returns Error; only a
      ' finished base Print replaces it.
      Print = EnumActionResult.Error

      Try
        Dim strTempFolder As String = IO.Path.Combine(PathHelper.GetTempPath, "ReportVelveLor_Besuchsbericht")
        IO.Directory.CreateDirectory(strTempFolder)

        Dim strErrMsg As String = ""
        ' Deletes files older than one day (TimeSpan 1,0,0,0 is one day) from the temp folder; a
        ' failure is reported but printing continues.
        Call FileHelper.DeleteObsoleteFilesInDir(strTempFolder, New TimeSpan(1, 0, 0, 0), "*.*", strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then
          Dim strMsg As String = "Fehler beim Löschen temporärer Dateien in Modul ReportVelveLor_BesuchsberichtBaseClass.Print"
          CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand, System.Windows.MessageBoxResult.None)
        End If

        ' An XML path set by the caller is used as it is; otherwise the form data goes into a
        ' uniquely named file, so a leftover file of the same name is not overwritten.
        If String.IsNullOrEmpty(XML) Then
          strXMLFile = PathHelper.CreateUniqueFilePath(IO.Path.Combine(strTempFolder, "ReportVelveLor_Besuchsbericht.xml"))
          Call WriteXMLFile_Besuchsbericht(strXMLFile, DataAccess, PrjRepNr, Reparatur)
          XML = strXMLFile
        End If

        Print = MyBase.Print()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      Finally
        ' Only the generated file is rolled back: the XML is cleared and the file deleted whether
        ' printing succeeded or failed, while a caller's XML path stays untouched.
        If Not String.IsNullOrEmpty(strXMLFile) Then XML = ""
        If File.Exists(strXMLFile) Then File.Delete(strXMLFile)
      End Try

    End Function
    Private Sub WriteXMLFile_Besuchsbericht(pstrXMLFile As String, pDA As DataAccess, pstrPrjRepNr As String, pbolIstReparatur As Boolean)
      Dim objFormFields As List(Of PdfLib.FormFieldContent) = DefinePDFFormFields.DefinePDFFormFieldsBesuchsbericht(pDA, pstrPrjRepNr, pbolIstReparatur)

      Dim objPdfContent As New PdfLib.PdfFileContent With {
                            .FormFields = objFormFields
                          }
      Dim strXML As String = objPdfContent.WriteXmlText

      ' The read-only attribute is cleared so File.WriteAllText can overwrite the file if it
      ' already exists.
      FileHelper.SetFileAttributeReadOnly(pstrXMLFile, False)
      File.WriteAllText(pstrXMLFile, strXML)
    End Sub

  End Class
  Public Class ReportVelveLor_PrjBesuchsbericht
    Inherits ReportVelvelor_BesuchsberichtBaseClass

    Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
          ' Eight templates numbered 1 to 8 cover 2 or 5 employee slots, each with and without
          ' Info and Notizen; the list is built once, on first access.
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_2Mitarbeiter.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(2, "Standard (Info)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_Info_2Mitarbeiter.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(3, "Standard (Notizen)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_2Mitarbeiter_Notizen.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(4, "Standard (Info Notizen)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_Info_2Mitarbeiter_Notizen.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(5, "Standard (5 Mitarbeiter)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_5Mitarbeiter.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(6, "Standard (5 Mitarbeiter Info)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_Info_5Mitarbeiter.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(7, "Standard (5 Mitarbeiter Notizen)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_5Mitarbeiter_Notizen.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
          _FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(8, "Standard (5 Mitarbeiter Info Notizen)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\PrjBesuchsbericht_Info_5Mitarbeiter_Notizen.pdf"), True, ModulCollection.ModulVelveLor_PrjBesuchsbericht, FormulaSection))
        End If
        Return _FormulaDefaultEntries
      End Get
    End Property
    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "VelveLor PrjBesuchsbericht WinReport" & ModulCollection.ModulVelveLor_PrjBesuchsbericht
      End Get
    End Property
    Public Overrides ReadOnly Property Reparatur As Boolean
      Get
        ' The project report is never a repair report, so the field definitions are always
        ' requested with False.
        Return False
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub
    Public Overrides Function GetDefaultXML() As String
      Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\Besuchsbericht.xml")
    End Function
  End Class
End Namespace
