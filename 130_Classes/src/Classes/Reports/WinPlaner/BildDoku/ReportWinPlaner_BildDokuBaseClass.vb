' Shared base for the picture-documentation reports. GetFields reads the XML and packs the Image
' rows two per row into an ImagesSortiert table, which is linked to Report through Report_Id. Init
' reads the compression flag from the parameters. If that flag is set, Print writes a temporary
' copy of the XML whose Path entries point at compressed image copies, prints through the base
' class, and then restores XML and deletes the temporary files. Subclasses supply the layout and
' set _MaxImgByteSize in their constructors. Init must run before Print, because Print reads the
' flag.
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common
Imports Common.VB.Classes

Namespace Classes.Reports.WinPlaner.BildDoku
    ''' <summary>
    ''' Drucken BildDoku
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ReportWinPlaner_BildDokuBaseClass
        Inherits LLReportBaseClass

#Region "Properties"

        ''' <summary>
        ''' Same text as the parameter key that Init looks up.
        ''' </summary>
        Public Const ParaBilderKomprimieren As String = "BilderKomprimieren"



        ''' <summary>
        ''' Init resets this to False every time, so the flag never carries over from an earlier
        ''' parameter set.
        ''' </summary>
        Private _BilderKomprimieren As Boolean
        Public Property BilderKomprimieren As Boolean
            Get
                Return Me._BilderKomprimieren
            End Get
            Set(value As Boolean)
                Me._BilderKomprimieren = value
            End Set
        End Property


        ''' <summary>
        ''' Byte limit handed to ImageHelper.KompGraphFile during Print. It is 0 here; each subclass
        ''' sets its own value in its constructor.
        ''' </summary>
        Protected _MaxImgByteSize As Long = 0
        Public ReadOnly Property MaxImgByteSize As Long
            Get
                Return Me._MaxImgByteSize
            End Get
        End Property

#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Destructor"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Liefert Abstack
        ''' </summary>
        ''' <returns>Abstack. Wenn etwas nicht stimmt Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetFields() As Object

            ' On failure the caller receives this empty DataSet instead of a partly built one.
            GetFields = New DataSet

            Dim RowCount As Integer = 0

            Try

                Dim BildDokuDataset As New DataSet
                ' The XML must produce an Image table with Path and Description columns and a
                ' Report table with Report_Id. If there are no Image elements, the table lookup
                ' returns Nothing and the method falls into the Catch block.
                BildDokuDataset.ReadXml(Me.XML)

                '----- Sortierte Bild_Tabelle ------
                Dim ImagesSortiertTable As New DataTable
                ImagesSortiertTable.TableName = "ImagesSortiert"

                'Für bis zu 2 Bilder.
                For RowCount = 1 To 2
                    ImagesSortiertTable.Columns.Add("Path" & RowCount.ToString, GetType(String))
                    ImagesSortiertTable.Columns.Add("Description" & RowCount.ToString, GetType(String))
                Next

                ' Every sorted row gets Report_Id 0, so all of them hang under the Report row
                ' whose Report_Id is 0.
                ImagesSortiertTable.Columns.Add("Report_Id", GetType(Integer))

                '----- Sortierte BerichtsBilder_Tabelle ------
                If BildDokuDataset.Tables("Image").Rows.Count > 0 Then
                    RowCount = 1

                    Dim ImageRow As DataRow = ImagesSortiertTable.NewRow

                    For Each originalImageRow As DataRow In BildDokuDataset.Tables("Image").Rows

                        ' A row is stored only once both slots are full. Five images give the rows
                        ' (1,2), (3,4) and (5, empty). The last partial row is added after the
                        ' loop.
                        If RowCount > 2 Then
                            ImagesSortiertTable.Rows.Add(ImageRow)
                            ImageRow = ImagesSortiertTable.NewRow
                            RowCount = 1
                        End If

                        'Spalten für das Bild mit Bildbeschreibung befüllen.
                        ImageRow("Path" & RowCount.ToString) = originalImageRow("Path")
                        ImageRow("Description" & RowCount.ToString) = originalImageRow("Description")
                        ImageRow("Report_Id") = 0

                        RowCount = RowCount + 1

                    Next
                    ImagesSortiertTable.Rows.Add(ImageRow)
                End If

                '----- Sortierte Bild_Tabelle anfügen ------
                BildDokuDataset.Tables.Add(ImagesSortiertTable)
                ' The relation enforces constraints. Report_Id must be unique in Report, and when
                ' images exist, a Report row with Report_Id 0 must exist, or Add throws.
                Dim DataRelation As New DataRelation("Report_ImagesSortiert", BildDokuDataset.Tables("Report").Columns("Report_Id"), BildDokuDataset.Tables("ImagesSortiert").Columns("Report_Id"))
                BildDokuDataset.Relations.Add(DataRelation)

                '----- Rückgabe -------------------
                GetFields = BildDokuDataset

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
            End Try
        End Function

        ''' <summary>
        ''' Gibt Variablen zurück
        ''' </summary>
        ''' <returns>Dictionary mit Variablen</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetVariables() As Dictionary(Of String, Object)
            ' These reports pass no variables, so the dictionary is always empty.
            Dim out As New Dictionary(Of String, Object)

            Return out


        End Function

        ''' <summary>
        ''' Reads the compression switch from the print parameters after the base class has
        ''' processed them.
        ''' </summary>
        Protected Overrides Sub Init(pParamsDict As Dictionary(Of String, String))

            Dim sValue As String = ""

            Try


                MyBase.Init(pParamsDict)

                Me._BilderKomprimieren = False
                ' The flag is set only when the key is present and its value equals
                ' BoolCollection.BoolTrue, ignoring case. Any other value, or a missing key,
                ' leaves it False.
                If pParamsDict.TryGetValue("BilderKomprimieren", sValue) AndAlso sValue.Equals(BoolCollection.BoolTrue, StringComparison.InvariantCultureIgnoreCase) Then
                    Me._BilderKomprimieren = True
                End If

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
            End Try

        End Sub

        ''' <summary>
        ''' Drucken - Alle Bilder innerhalb einer XML als temporäre Datei speichern und die Pfade hierfür in einer XML hinzufügen.
        ''' Diese XML wird als Datenquelle gesetzt und drucken ausgelöst
        ''' </summary>
        ''' <returns>EnumActionResult</returns>
        ''' <remarks></remarks>
        Protected Overrides Function Print() As EnumActionResult

            ' The result stays Error unless the base Print is reached and returns a result.
            Print = EnumActionResult.Error
            Dim OriginalXML As String = Me.XML
            Dim TempXML As String = ""
            Dim NewImgPathList As New Generic.List(Of String)

            Try
                ' The same temporary subfolder is used on every print. CreateDirectory does
                ' nothing if the folder already exists.
                Dim TmpImgPath As String = IO.Path.Combine(PathHelper.GetTempPath, "ReportWinPlaner_BildDoku")
                Directory.CreateDirectory(TmpImgPath)

                ' Automatisch beim Start der Anwendung bereits ausgeführt oder zumindest alle Dateien, die älter als ein Tag sind.
                Dim deleteErrors As String = ""
                ' Removes files older than one day. Delete errors are collected and shown, but
                ' printing still continues.
                FileHelper.DeleteObsoleteFilesInDir(TmpImgPath, New TimeSpan(1, 0, 0, 0), "*.*", deleteErrors)
                If Not String.IsNullOrEmpty(deleteErrors) Then
                    Dim sMsg As String = "Fehler beim Löschen temporärer Dateien in Modul ReportWinPlaner_BildDokuBaseClass.Print"
                    CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & ControlChars.NewLine & ControlChars.NewLine & deleteErrors, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If

                If BilderKomprimieren Then
                    ' Every Path element at any depth in the document is processed.
                    Dim xdocOrg As XDocument = XDocument.Load(Me.XML)

                    For Each oRow As XElement In xdocOrg.Descendants("Path").ToList
                        Dim sImgPath As String = oRow.Value
                        ' A path that starts neither with "\\" nor has ":" as its second character
                        ' is treated as relative. It is resolved against the folder of ReportFile,
                        ' so "img\a.jpg" is looked up beside that file.
                        If Not Left(sImgPath, 2) = "\\" And Not Mid(sImgPath, 2, 1) = ":" Then
                            sImgPath = Path.Combine(Path.GetDirectoryName(ReportFile), sImgPath)
                        End If
                        ' The element is rewritten only when KompGraphFile returns more than zero
                        ' and newImgPath no longer matches the source path (ignoring case).
                        ' Otherwise the original path stays in the XML.
                        Dim newImgPath As String = sImgPath

                        ' Die Originaldatei komprimieren
                        If ImageHelper.KompGraphFile(newImgPath, MaxImgByteSize, TmpImgPath) > 0 And Not String.Equals(newImgPath, sImgPath, StringComparison.InvariantCultureIgnoreCase) Then

                            ' Wird die Originaldatei verwendet, dann wird der neue Bildpfad gesetzt. Ansonsten bleibt es eine Kopie
                            oRow.Value = newImgPath

                            ' Diese Komprimierte Kopie ebenfalls löschen
                            NewImgPathList.Add(newImgPath)
                        End If
                    Next

                    ' The copy gets a unique name in the temporary folder, based on the XML file
                    ' name, so the original data file is never overwritten.
                    TempXML = PathHelper.CreateUniqueFilePath(Path.Combine(TmpImgPath, Path.GetFileName(XML)))

                    ' XML is swapped before saving, so the base Print reads the copy that points
                    ' at the compressed images.
                    XML = TempXML
                    xdocOrg.Save(XML)
                End If

                Print = MyBase.Print()

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
            Finally
                ' Runs whether printing succeeded or failed. It restores the original XML path for
                ' later calls and removes the temporary XML. When compression was off, TempXML is
                ' empty and File.Exists returns False.
                If Not String.Equals(XML, OriginalXML) Then
                    XML = OriginalXML
                End If

                If File.Exists(TempXML) Then File.Delete(TempXML)

                ' The compressed copies are deleted only after printing, because the temporary XML
                ' referred to them until then.
                NewImgPathList.ForEach(Sub(sImgPath)
                                           File.Delete(sImgPath)
                                       End Sub)
            End Try
        End Function






#End Region

    End Class


End Namespace
