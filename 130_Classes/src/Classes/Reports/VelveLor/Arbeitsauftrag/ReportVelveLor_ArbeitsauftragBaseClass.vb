' Builds work-order PDF form reports whose field data comes from a database when no XML is
' supplied. Init turns connection parameters into a DataAccess object and reads PrjRepNr. Print
' generates a field XML from those values, points XML at it for the inherited PDF form Print, and
' clears both afterwards. The two concrete classes differ in their templates, section key and the
' Reparatur flag passed to the field definitions.
Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports System.Windows

Namespace Classes.Reports.VelveLor.Arbeitsauftrag
  Public MustInherit Class ReportVelvelor_ArbeitsauftragBaseClass
    Inherits PDFFormReportBaseClass

#Region "Consts"


#End Region

#Region "Fields"

    Private _DataAccess As DataAccess
    Private _PrjRepNr As String

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Set by each concrete class and passed as pbolIstReparatur when the field XML is generated.
    ''' </summary>
    Public MustOverride ReadOnly Property Reparatur As Boolean
    Public Property DataAccess As DataAccess
      Get
        DataAccess = _DataAccess
      End Get
      Set(value As DataAccess)
        _DataAccess = value
      End Set
    End Property
    ''' <summary>
    ''' A FirmenNr is required when the base requires one or when a server or database path was
    ''' given. DataAccess is read without a null check, so Init must have run first.
    ''' </summary>
    Public Overrides ReadOnly Property FirmenNrRequired As Boolean
      Get
        If MyBase.FirmenNrRequired Then
          Return True
        Else
          Return Not String.IsNullOrEmpty(DataAccess.Server) Or
                 Not String.IsNullOrEmpty(DataAccess.DatabasePath)
        End If
      End Get
    End Property
    Public Property PrjRepNr As String
      Get
        PrjRepNr = _PrjRepNr
      End Get
      Set(value As String)
        _PrjRepNr = value
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' FirmenNr is copied only after the base Init has run, and each Init replaces DataAccess with
    ''' a fresh object.
    ''' </summary>
    Protected Overrides Sub Init(pParamsDict As Dictionary(Of String, String))

      Dim lstrParaValue As String = ""

      Try

        MyBase.Init(pParamsDict)

        'DataAccess Parameter auslesen
        DataAccess = New DataAccess
        DataAccess.FirmenNr = FirmenNr

        ' Each connection value is taken only if its key is present; a missing key keeps the
        ' DataAccess default.
        If pParamsDict.TryGetValue("SQLServer", lstrParaValue) Then
          DataAccess.Server = lstrParaValue
        End If

        If pParamsDict.TryGetValue("SQLUser", lstrParaValue) Then
          DataAccess.User = lstrParaValue
        End If

        If pParamsDict.TryGetValue("SQLPasswort", lstrParaValue) Then
          DataAccess.Password = lstrParaValue
        End If

        If pParamsDict.TryGetValue("DatabasePath", lstrParaValue) Then
          DataAccess.DatabasePath = lstrParaValue
        End If

        ' A non-empty server selects Sql, otherwise AccessDB; for example, a DatabasePath with no
        ' SQLServer gives AccessDB.
        DataAccess.DBType = If(String.IsNullOrEmpty(DataAccess.Server),
                             DataAccess.EnumDBType.AccessDB,
                             DataAccess.EnumDBType.Sql)

        'PrjRepNr
        PrjRepNr = ""
        ' PrjRepNr starts empty on each Init and is taken as given from the parameters.
        If pParamsDict.TryGetValue("PrjRepNr", lstrParaValue) Then
          PrjRepNr = lstrParaValue
        End If


      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      End Try
    End Sub
    Protected Overrides Function Print() As EnumActionResult

      Dim lenuResult As EnumActionResult = EnumActionResult.Error
      Dim lstrXMLFile As String = ""
      Try
        Dim lstrTempPath As String = IO.Path.Combine(PathHelper.GetTempPath, "ReportVelveLor_Arbeitsauftrag")
        IO.Directory.CreateDirectory(lstrTempPath)

        Dim lstrLöschfehler As String = ""
        FileHelper.DeleteObsoleteFilesInDir(lstrTempPath, New TimeSpan(1, 0, 0, 0), "*.*", lstrLöschfehler)
        If Not String.IsNullOrEmpty(lstrLöschfehler) Then
          Dim lstrMessage As String = "Fehler beim Löschen temporärer Dateien in Modul ReportVelveLor_ArbeitsauftragBaseClass.Print"
          CdMsgBox.ShowMsg(lstrMessage, "Fehlermeldung", lstrMessage & ControlChars.NewLine & ControlChars.NewLine & lstrLöschfehler, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        End If


        ' The XML is generated from the database only when the caller supplied none, and XML is
        ' set to it so the base Print reads it. If the base merges report files and calls Print
        ' again, this override finds XML already set and reuses the file. Its own lstrXMLFile
        ' stays empty there, so its Finally leaves XML alone.
        If String.IsNullOrEmpty(XML) Then

          lstrXMLFile = PathHelper.CreateUniqueFilePath(IO.Path.Combine(lstrTempPath, "ReportVelveLor_Arbeitsauftrag.xml"))
          WriteXMLFile_Arbeitsauftrag(lstrXMLFile, DataAccess, PrjRepNr, Reparatur)

          XML = lstrXMLFile
        End If


        lenuResult = MyBase.Print()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      Finally
        ' XML is reset only if this call generated it, leaving a caller-supplied path untouched.
        If Not String.IsNullOrEmpty(lstrXMLFile) Then
          XML = ""
        End If
        If IO.File.Exists(lstrXMLFile) Then
          IO.File.Delete(lstrXMLFile)
        End If
      End Try

      Return lenuResult

    End Function
    ''' <summary>
    ''' Fields come from DefinePDFFormFields for the given connection, number and repair flag, are
    ''' wrapped in a PdfFileContent and serialised. WriteAllText then replaces any existing content.
    ''' </summary>
    Private Sub WriteXMLFile_Arbeitsauftrag(pstrXMLFile As String, pDA As DataAccess, pstrPrjRepNr As String, pbolIstReparatur As Boolean)

      Dim lListOfFields As List(Of PdfLib.FormFieldContent)

      lListOfFields = DefinePDFFormFields.DefinePDFFormFieldsArbeitsAuftrag(pDA, pstrPrjRepNr, pbolIstReparatur)

      Dim lPdfFileContent As PdfLib.PdfFileContent = New PdfLib.PdfFileContent With {
        .FormFields = lListOfFields
      }

      Dim lXMLText As String = lPdfFileContent.WriteXmlText()
      FileHelper.SetFileAttributeReadOnly(pstrXMLFile, False)
      IO.File.WriteAllText(pstrXMLFile, lXMLText)

    End Sub

#End Region ' Methods

  End Class ' ReportVelvelor_ArbeitsauftragBaseClass

  ''' <summary>
  ''' Project work order with four layouts numbered 1 to 4, of which only the first is flagged True.
  ''' </summary>
  Public Class ReportVelveLor_PrjArbeitsauftrag
    Inherits ReportVelvelor_ArbeitsauftragBaseClass

#Region "Fields"

    Private _FormulaDefaultEntries As List(Of ReportFile)

#End Region ' Fields

#Region "Properties"

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of ReportFile)
          _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Arbeitsauftrag.pdf"), True, ModulCollection.ModulVelveLor_PrjArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(2, "Standard (Linien)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Arbeitsauftrag_Linien.pdf"), False, ModulCollection.ModulVelveLor_PrjArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(3, "Standard (10 Mitarbeiter)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Arbeitsauftrag_10Mitarbeiter_Linien.pdf"), False, ModulCollection.ModulVelveLor_PrjArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(4, "Standard (13 Mitarbeiter)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Arbeitsauftrag_13Mitarbeiter_Linien.pdf"), False, ModulCollection.ModulVelveLor_PrjArbeitsauftrag, FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property
    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "VelveLor PrjArbeitsauftrag WinReport" & ModulCollection.ModulVelveLor_PrjArbeitsauftrag
      End Get
    End Property
    ''' <summary>
    ''' False here is what reaches the field definitions as pbolIstReparatur.
    ''' </summary>
    Public Overrides ReadOnly Property Reparatur As Boolean
      Get
        Return False
      End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Public Overrides Function GetDefaultXML() As String
      Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\Arbeitsauftrag.xml")
    End Function

#End Region ' Methods

  End Class ' ReportVelveLor_PrjArbeitsauftrag

  ''' <summary>
  ''' Repair work order with the same four layout variants on the Reparaturauftrag templates and
  ''' Reparatur True. GetDefaultXML returns the same path as the project class.
  ''' </summary>
  Public Class ReportVelveLor_RepArbeitsauftrag
    Inherits ReportVelvelor_ArbeitsauftragBaseClass

#Region "Fields"

    Private _FormulaDefaultEntries As List(Of ReportFile)

#End Region ' Fields

#Region "Properties"

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of ReportFile)
          _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Reparaturauftrag.pdf"), True, ModulCollection.ModulVelveLor_RepArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(2, "Standard (Linien)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Reparaturauftrag_Linien.pdf"), False, ModulCollection.ModulVelveLor_RepArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(3, "Standard (10 Mitarbeiter)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Reparaturauftrag_10Mitarbeiter_Linien.pdf"), False, ModulCollection.ModulVelveLor_RepArbeitsauftrag, FormulaSection))
          _FormulaDefaultEntries.Add(New ReportFile(4, "Standard (13 Mitarbeiter)", IO.Path.Combine(DefaultReportFilePath, "VelveLor\Reparaturauftrag_13Mitarbeiter_Linien.pdf"), False, ModulCollection.ModulVelveLor_RepArbeitsauftrag, FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property
    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "VelveLor RepArbeitsauftrag WinReport" & ModulCollection.ModulVelveLor_RepArbeitsauftrag
      End Get
    End Property
    Public Overrides ReadOnly Property Reparatur As Boolean
      Get
        Return True
      End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Public Overrides Function GetDefaultXML() As String
      Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\Arbeitsauftrag.xml")
    End Function

#End Region

  End Class
End Namespace
