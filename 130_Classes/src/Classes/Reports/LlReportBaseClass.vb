' Drives the ListLabel reporting component for design, print, preview and export runs, and feeds
' it data read from the report XML. Print creates one component instance per call, binds the
' DataSet built by GetFields and the dictionary from GetVariables, then branches on Modus. The
' instance is disposed in Finally. While the instance lives, the WithEvents handlers adjust
' preview options and record viewer button clicks in Printed, and the preview branch turns Printed
' into its result. GetLlExportTarget maps format names to export targets for both ValidateParams
' and the export branch.
Imports System.IO
Imports evrilix.Reporting
Imports System.Transactions
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace Classes.Reports
    Public MustInherit Class LLReportBaseClass
        Inherits ReportBaseClass

#Region "Declarations"

        'Definition der Membervariablen und -constanten
        Protected WithEvents _LL As ListLabel = Nothing
        ''' <summary>
        ''' Cache for SupportedModes. It stays Nothing until the first read fills it, and later
        ''' reads return the same array.
        ''' </summary>
        Private _SupportedModes As String() = Nothing

#End Region

#Region "Constructor & Destructor"

        Public Sub New()

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Set to True by LL_ViewerButtonClicked while a preview is open, and reset to False by
        ''' Print just before each preview run. Only the preview branch of Print reads it.
        ''' </summary>
        Private Property Printed As Boolean
        Public Overrides ReadOnly Property SupportedModes() As String()
            Get
                ' Built lazily on first access. Design, Export, GetFormulaEntries, Print,
                ' PrintPreview and UpdateFormula are the six modes this class accepts.
                If IsNothing(_SupportedModes) Then
                    _SupportedModes = New String() {ModusCollection.ModusDesign, ModusCollection.ModusExport, ModusCollection.ModusGetFormulaEntries, ModusCollection.ModusPrint,
                                                    ModusCollection.ModusPrintPreview, ModusCollection.ModusUpdateFormula}
                End If
                Return _SupportedModes
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob der Report als Parameter eine XML-Datei benötigt
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property XMLRequired As Boolean
            Get
                Dim blnXMLRequired As Boolean

                ' Both Modus and the constants are upper-cased, so "print" and "Print" both match.
                ' Only design, export, print and preview need the XML. GetFormulaEntries,
                ' UpdateFormula and any unknown mode report False.
                Select Case UCase(Modus)
                    Case UCase(ModusCollection.ModusDesign), UCase(ModusCollection.ModusExport), UCase(ModusCollection.ModusPrint), UCase(ModusCollection.ModusPrintPreview)
                        blnXMLRequired = True
                    Case Else
                        blnXMLRequired = False
                End Select
                Return blnXMLRequired
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Reportdefinition nach dem Aufruf des Drucken-Dialogs vornehmen
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub LL_DefinePrintOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles _LL.DefinePrintOptions
            ' Handler for the component's DefinePrintOptions event. Only preview runs get the
            ' window title and the extra string option; print, export and design keep the
            ' component's defaults.
            If Modus = ModusCollection.ModusPrintPreview Then
                'Name der Vorschau setzen
                _LL.Core.LlPrintSetOptionString(12, WinTitle)
                _LL.Core.LlPrintSetOptionString(CType(2, LlPrintOptionString), "PRV")
            End If
        End Sub

        Private Sub LL_ViewerButtonClicked(sender As Object, e As ViewerButtonClickedEventArgs) Handles _LL.ViewerButtonClicked
            ' Only the button ids listed below mark the run as printed. Id 114 is matched but has
            ' no effect, like any unlisted id. Once set, Printed stays True until Print clears it
            ' at the start of the next preview.
            Select Case e.Id

                Case 112, 16496
                    Printed = True

                Case 113, 16497
                    Printed = True

                Case 115
                    Printed = True

                Case 116
                    Printed = True

                Case 114

            End Select
        End Sub

        ''' <summary>
        ''' Gibt die Felder des Reports als Datenset zurück
        ''' </summary>
        ''' <returns>Datenset</returns>
        ''' <remarks></remarks>
        Public Overridable Function GetFields() As Object
            'Eine XML-Datei mit Feldern & Variablen ist zwingend erforderlich für einen Druck!
            Dim Fields As Object = New DataSet
            ' Any failure while reading or linking, such as unreadable XML or a Variablen table
            ' without rows, is shown to the user. The function then returns the empty DataSet
            ' created above, not the partly processed one.
            Try
                Dim ds As New DataSet
                ds.ReadXml(XML)

                'Falls die XML-Datei mindestens die Variablen als Tabelle enthält, ...
                Dim dt_variablen As DataTable = ds.Tables("Variablen")
                ' Without a Variablen table the DataSet is returned exactly as read, with no added
                ' columns or relations.
                If Not IsNothing(dt_variablen) Then
                    'Sorgt der folgende Relation (Master-Detail) sollte die Variablen-Tabelle als Master-Tabelle die Kennung "Id" enthalten
                    dt_variablen.Columns.Add("Id")
                    'Setzt die id
                    ds.Tables("Variablen").Rows(0)("Id") = 1

                    'Detail-Tabellen identifizieren und die Relation setzen
                    For Each dt As DataTable In ds.Tables
                        ' Every other table gets a VariablenId column with 1 in each row, so all
                        ' its rows point at the single master row. Only row 0 of Variablen
                        ' receives an Id; further Variablen rows keep it empty.
                        If Not dt.TableName = "Variablen" Then
                            dt.Columns.Add("VariablenId")
                            For Each row As DataRow In dt.Rows
                                row("VariablenId") = 1
                            Next
                        End If
                    Next

                    'Relations als Verbindung zwischen Master und Detail festlegen
                    For Each dt As DataTable In ds.Tables
                        If Not dt.TableName = "Variablen" Then
                            ' Relations are added in a second pass because both key columns must
                            ' already exist. Example: tables Variablen and Positionen yield the
                            ' relation "Variablen_Positionen" from Variablen.Id to
                            ' Positionen.VariablenId.
                            Dim relation As New DataRelation(dt_variablen.TableName & "_" & dt.TableName, dt_variablen.Columns("Id"), dt.Columns("VariablenId"))
                            ds.Relations.Add(relation)
                        End If
                    Next
                End If

                'Fields zurückgeben
                Fields = ds
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            Return Fields
        End Function
        ''' <summary>
        ''' Gibt den LlExportTarget zurück, der zum im Parameter angegebenen Exportformat gehört. Diese Funktion kann benötigt werden,
        ''' um z.B. das Exportdialogfenster von List&Label über die Methode "Export" aufzurufen.
        ''' </summary>
        ''' <returns>True, falls das übergebene Exportformat existiert</returns>
        ''' <remarks></remarks>
        Public Function GetLlExportTarget(ByVal pstrExportFormat As String, ByRef prefenuLlExportTarget As LlExportTarget) As Boolean
            Dim functionReturnValue As Boolean = False
            ' The target is set to the zero enum value first, so the caller gets a defined value
            ' even when the format is unknown and False is returned.
            prefenuLlExportTarget = CType(0, LlExportTarget)
            Try

                ' ToLower makes matching case-insensitive, so "PDF" and "Pdf" both map to Pdf.
                ' "metafile" is the only name that differs from its target (Emf). A Nothing format
                ' throws here, is shown as an error and yields False.
                Select Case pstrExportFormat.ToLower
                    Case "bitmap"
                        prefenuLlExportTarget = LlExportTarget.Bitmap
                    Case "docx"
                        prefenuLlExportTarget = LlExportTarget.DOCX
                    Case "html"
                        prefenuLlExportTarget = LlExportTarget.HTML
                    Case "jpeg"
                        prefenuLlExportTarget = LlExportTarget.Jpeg
                    Case "jqm"
                        prefenuLlExportTarget = LlExportTarget.JQM
                    Case "metafile"
                        prefenuLlExportTarget = LlExportTarget.Emf
                    Case "mhtml"
                        prefenuLlExportTarget = LlExportTarget.MHTML
                    Case "multitiff"
                        prefenuLlExportTarget = LlExportTarget.MultiTiff
                    Case "pdf"
                        prefenuLlExportTarget = LlExportTarget.Pdf
                    Case "png"
                        prefenuLlExportTarget = LlExportTarget.Png
                    Case "preview"
                        prefenuLlExportTarget = LlExportTarget.Preview
                    Case "rtf"
                        prefenuLlExportTarget = LlExportTarget.RTF
                    Case "svg"
                        prefenuLlExportTarget = LlExportTarget.SVG
                    Case "text"
                        prefenuLlExportTarget = LlExportTarget.Text
                    Case "textlayout"
                        prefenuLlExportTarget = LlExportTarget.TextLayout
                    Case "tiff"
                        prefenuLlExportTarget = LlExportTarget.Tiff
                    Case "tty"
                        prefenuLlExportTarget = LlExportTarget.TTY
                    Case "xhtml"
                        prefenuLlExportTarget = LlExportTarget.XHTML
                    Case "xls"
                        prefenuLlExportTarget = LlExportTarget.XLS
                    Case "xlsx"
                        prefenuLlExportTarget = LlExportTarget.XLSX
                    Case "xml"
                        prefenuLlExportTarget = LlExportTarget.Xml
                    Case "xps"
                        prefenuLlExportTarget = LlExportTarget.XPS
                    Case Else
                        ' Unknown names leave the Try before the success flag is set, so the
                        ' function returns False without any message.
                        Exit Try
                End Select

                functionReturnValue = True
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

            Return functionReturnValue
        End Function

        ''' <summary>
        ''' Erzeugt und liefert zurück die Variablen für den Report 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetVariables() As Dictionary(Of String, Object)
            ' Returns an empty dictionary when the XML has no Variablen table or reading fails.
            ' Otherwise it holds one entry per column of the first Variablen row, keyed by column
            ' name.
            Dim Variables As New Dictionary(Of String, Object)
            Try
                Dim dctVariablen As New Dictionary(Of String, Object)
                Dim ds As New DataSet
                ds.ReadXml(XML)
                If IsNothing(ds.Tables("Variablen")) Then Exit Try
                ' Only the first row is used and further rows are ignored. An empty table makes
                ' Rows(0) throw, which ends in the error dialog and the empty result. Column names
                ' are unique within a DataTable, so Add below cannot meet a duplicate key.
                Dim r As DataRow = ds.Tables("Variablen").Rows(0)
                For i As Integer = 0 To ds.Tables("Variablen").Columns.Count - 1
                    Dim key As String = ds.Tables("Variablen").Columns(i).ColumnName
                    Dim val As Object = r(i)
                    dctVariablen.Add(key, val)
                Next
                Variables = dctVariablen
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            Return Variables
        End Function

        ''' <summary>
        ''' Initialisiert die benötigten Report-Parameter
        ''' </summary>
        ''' <param name="pParamsDict">Dictionary mit allen Parameternamen und -Werten</param>
        ''' <remarks></remarks>
        Protected Overrides Sub Init(ByVal pParamsDict As Dictionary(Of String, String))
            ' Errors from base initialization are shown here and swallowed, so the caller carries
            ' on with whatever state the base reached.
            Try
                MyBase.Init(pParamsDict)
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
        ''' <summary>
        ''' Druckt den Report aus
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function Print() As EnumActionResult
            'Funktionsrückgabewert (Vorbelegung: Error)
            Dim functionReturnValue As EnumActionResult = EnumActionResult.Error
            ' The ListLabel instance lives only for this call. Assigning it to the WithEvents
            ' field _LL connects the handlers above, and Finally disposes it on every path.
            Try
                ' LL-Instanz anlegen
                ' Die Lizenzierung befindet sich in der Datei licenses.licenx
                ' Diese bitte per Right-Click > Properties (Eigenschaften) auf "Ressource" setzen und ins Projekt kopieren.
                ' Die enstandene Datein bitte einchecken.
                _LL = New ListLabel
                _LL.LicensingInfo = "<LL_LICENSING_INFO>"

                ' Vorgaben setzen
                _LL.AutoShowSelectFile = False
                _LL.AutoShowPrintOptions = True
                _LL.AddVarsToFields = True
                '' Vorschauen über "Solid"-Rendering
                _LL.ExportOptions.Add(CType(5, LlExportOption), "0")
                _LL.Core.LlSetOption(CType(100, LlOption), 1)
                _LL.Core.LlSetOption(260, 1)

                ' Daten zuweisen
                _LL.SetDataBinding(GetFields())
                ' Variablen zuweisen
                _LL.Variables.AddFromDictionary(GetVariables())

                ' Projekt-Datei zuweisen
                _LL.AutoProjectFile = ReportFile
                'Abhängig vom Bearbeitungsmodus, ...
                Select Case Modus
                    Case ModusCollection.ModusPrint
                        'Direkte Druckausgabe aller Vorlagen als Batch-Lauf
                        _LL.AutoDestination = LlPrintMode.Normal
                        ' Cancelling raises LL_User_Aborted_Exception. Exit Select then skips the
                        ' OkPrinted assignment, so the result stays Abort.
                        Try
                            _LL.Print()
                        Catch ex As LL_User_Aborted_Exception
                            ' A cancel in the print options dialog returns Abort.
                            functionReturnValue = EnumActionResult.Abort
                            Exit Select
                        End Try
                        functionReturnValue = EnumActionResult.OkPrinted
                    Case ModusCollection.ModusPrintPreview
                        'Vorschau
                        Printed = False
                        ' Printed was cleared just before this, so only button clicks made during
                        ' this preview count toward the result.
                        _LL.AutoDestination = LlPrintMode.Export
                        'Fehler LL_User_Aborted_Exception 6 bei Abbrechen abfangen!
                        Try
                            _LL.Print()
                        Catch ex As LL_User_Aborted_Exception
                            functionReturnValue = EnumActionResult.Abort
                            Exit Select
                        End Try

                        ' The result is the enum value numbered 1 when one of the tracked viewer
                        ' buttons was clicked, otherwise the value numbered 0. An abort has
                        ' already left the Select with Abort.
                        functionReturnValue = CType(If(Printed, 1, 0), EnumActionResult)
                    Case ModusCollection.ModusDesign
                        ' Designer mit Rahmencaption aufrufen
                        _LL.DesignerWorkspace.Caption = WinTitle
                        ' If Design returns normally, the result is Ok. Only an exception changes
                        ' it, and the outer Catch then leaves Error.
                        _LL.Design()
                        functionReturnValue = EnumActionResult.Ok
                    Case ModusCollection.ModusExport
                        'Export
                        'Verzeichnis überprüfen bzw. anlegen
                        Dim strDir As String = IO.Path.GetDirectoryName(ExportFile)
                        ' GetDirectoryName returns an empty string for a bare file name such as
                        ' "out.pdf", which is then taken to mean the current directory.
                        If strDir IsNot Nothing AndAlso strDir.Length = 0 Then strDir = Directory.GetCurrentDirectory()
                        If Not Directory.Exists(strDir) Then
                            ' A failed CreateDirectory is swallowed, and the second Exists check
                            ' decides. On failure, Exit Try leaves the result at Error while
                            ' Finally still disposes the component.
                            Try : Directory.CreateDirectory(strDir) : Catch : End Try
                        End If
                        If Not Directory.Exists(strDir) Then
                            MessageBox.Show("Parameter 'ExportFile':" & vbCrLf & "Das folgende Dateiverzeichnis konnte nicht angelegt werden:" & vbCrLf & vbCrLf & strDir, "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Try
                        End If

                        ' With an empty ExportFileFormat, or a name GetLlExportTarget does not
                        ' know, the target stays at the zero enum value. Unknown names are
                        ' rejected earlier by ValidateParams, not here.
                        Dim expTarget As LlExportTarget = CType(0, LlExportTarget)
                        If Not String.IsNullOrEmpty(ExportFileFormat) Then
                            GetLlExportTarget(ExportFileFormat, expTarget)
                        End If
                        Dim exportConfig As New ExportConfiguration(expTarget, ExportFile, ReportFile)
                        exportConfig.ShowResult = False
                        _LL.Export(exportConfig)

                        functionReturnValue = EnumActionResult.Ok
                    Case Else
                        'Andere nicht unterstützte Modi
                        MessageBox.Show("Der Modus """ & Modus & """ wird von List&Label-Reports nicht unterstützt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                End Select
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Finally
                ' Disposing the instance and setting _LL to Nothing also detaches the WithEvents
                ' handlers, so the next call starts with a fresh instance.
                If Not IsNothing(_LL) Then
                    _LL.Dispose()
                    _LL = Nothing
                End If
            End Try
            Return functionReturnValue
        End Function

        ''' <summary>
        ''' Wertebereich der eingegebenen Paramter überprüfen und Fehlermeldung als String zurückgeben
        ''' </summary>
        ''' <returns>Ungültige Eingabeparameter als String zur Ausgabe in einer Meldung</returns>
        ''' <remarks>Aufzurufen automatisch beim Start (aus der Main heraus)</remarks>
        Public Overrides Function ValidateParams() As String
            Dim strError As String = ""
            Try
                strError = MyBase.ValidateParams()
                ' Base validation runs first. When it reports anything, the export format is not
                ' checked, so only the base message is returned.
                If Not String.IsNullOrEmpty(strError) Then Exit Try

                ' An empty format is accepted. Only a non-empty unknown name such as "doc"
                ' produces the message.
                If Not String.IsNullOrEmpty(ExportFileFormat) Then
                    Dim expTarget As LlExportTarget = CType(0, LlExportTarget)
                    If Not GetLlExportTarget(ExportFileFormat, expTarget) Then
                        strError = "Ungüliger Wert für Parameter 'ExportFileFormat': " & ExportFileFormat & vbCrLf
                    End If
                End If

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            Return strError
        End Function
#End Region

    End Class

End Namespace
