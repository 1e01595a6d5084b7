' Builds a fillable PDF form from InfoDB configuration. CreatePdfForm loads two field lists for an
' area: the configurations behind the entry values for the given number form the body, and the
' area's configuration list forms the header. It lays the fields out page by page through
' PrintPdfFormFieldsOnPage, which returns the fields that did not fit, and adds pages until none
' remain. The print date and page footer are drawn only after all pages exist, because the page
' count is known only then. The creator is a single, lazily built instance that keeps no state
' between calls.
Imports PdfLib
Imports Xfinium.Pdf
Imports Xfinium.Pdf.Forms
Imports Xfinium.Pdf.Graphics
Imports Xfinium.Pdf.Annotations

Namespace Classes.Reports.VelveLor.InfoDB
Public Class InfoDBPdfFormCreator

#Region "Singleton-Konzept"

#Region "Fields"

  Private Shared _Instance As InfoDBPdfFormCreator

#End Region 'Fields

#Region "Properties"

  Public Shared ReadOnly Property Instance As InfoDBPdfFormCreator
    Get
      ' Created on first access and reused afterwards; the private constructor prevents other
      ' instances.
      If IsNothing(_Instance) Then
        _Instance = New InfoDBPdfFormCreator
      End If
      Return _Instance
    End Get
  End Property

#End Region 'Properties

#Region "Constructor"

  ''' <summary>
  ''' Tritt nur 1x auf
  ''' </summary>
  Private Sub New()

  End Sub

#End Region 'Constructor

#End Region 'Singleton-Konzept

  Public Sub CreatePdfForm(pstrPdfFilePath As String, pDA As Global.Common.VB.Classes.DataAccess, penuBereich As Global.Common.VB.Data.Entities.EnumInfoDBBereich, pstrNr As String,
                           pintLeftMargin As Integer, pintRightMargin As Integer, pintTopMargin As Integer, pintBottomMargin As Integer,
                           pintColumnCount As Integer, pintColumnSpacing As Integer, pintRowSpacing As Integer, pintCaptionWidth As Integer,
                           pbolLandscape As Boolean, pintFontSize As Integer, pstrPrintFieldPrefix As String, pintHeaderHeight As Integer, pintHeaderColumnCount As Integer,
                           pstrHeadline As String, pbolPagesCount As Boolean, pbolPrintDate As Boolean)

    ' Page sizes are A4 in PDF points (595 x 842), swapped for landscape.
    Dim intPageWidth As Integer = If(pbolLandscape, 842, 595)
    Dim intPageHeight As Integer = If(pbolLandscape, 595, 842)

    Dim errmsg As String = ""
    Dim objIBSWRepository As New Global.Common.VB.Data.Repositories.InfoDBEingabeWertRepository(pDA)
    Dim objIBSW As List(Of Global.Common.VB.Data.Entities.InfoDBEingabeWert) = objIBSWRepository.GetListByBereichNr(penuBereich.ToString, pstrNr, True, errmsg)
    If Not String.IsNullOrEmpty(errmsg) Then
      Throw New Exception(Global.Common.VB.Classes.ErrorHelper.TruncateErrMsg(errmsg))
    End If
    ' Body fields come from the configurations of the loaded entry values, sorted by
    ' ReihenfolgeNr.
    Dim lisKonfig As List(Of Global.Common.VB.Data.Entities.InfoDBKonfig) = (From ew In objIBSW Select ew.Konfig).OrderBy(Function(k) k.ReihenfolgeNr).ToList

    Dim objIBRepository As New Global.Common.VB.Data.Repositories.InfoDBKonfigRepository(pDA)
    Dim lisHeaderFields As List(Of Global.Common.VB.Data.Entities.InfoDBKonfig) = objIBRepository.GetList(penuBereich.ToString, Nothing, True, False, errmsg)
    If Not String.IsNullOrEmpty(errmsg) Then
      Throw New Exception(Global.Common.VB.Classes.ErrorHelper.TruncateErrMsg(errmsg))
    End If
    lisHeaderFields = (From h In lisHeaderFields Order By h.ReihenfolgeNr).ToList

    Dim objPdfDoc As New PdfFixedDocument()
    Dim objFont As New PdfStandardFont(PdfStandardFontFace.Helvetica, pintFontSize)

    ' The loop is tested at the end, so an empty body list still produces one page with headline
    ' and header. Every page places at least one body field, so the loop always ends.
    Do
      Dim objPage As PdfPage = objPdfDoc.Pages.Add()
      objPage.Width = intPageWidth
      objPage.Height = intPageHeight
      Dim intHeaderTop As Integer = pintTopMargin
      Dim intHeaderBottom As Integer
      If Not String.IsNullOrEmpty(pstrHeadline) Then
        Dim objHeadlineFont As New PdfStandardFont(PdfStandardFontFace.Helvetica, pintFontSize + 2) With {
          .Bold = True
        }
        Dim objBrush As New PdfBrush
        ' With font size 10 the headline is 12 pt bold, indented by 12/8 = 1.5 pt, and the header
        ' area starts 12 pt below the top margin.
        objPage.Graphics.DrawString(pstrHeadline, objHeadlineFont, objBrush, pintLeftMargin + objHeadlineFont.Size / 8, pintTopMargin)
        intHeaderTop += CInt(objHeadlineFont.Size)
      End If
      intHeaderBottom = intHeaderTop + pintHeaderHeight
      ' Header fields use their own column count and no row spacing. The remainder this call
      ' returns is discarded, so header fields that do not fit are left out instead of moving to
      ' another page.
      PrintPdfFormFieldsOnPage(objPage, objFont, lisHeaderFields, pintLeftMargin, pintRightMargin, intHeaderTop, intHeaderBottom, pintHeaderColumnCount, pintColumnSpacing, 0, pintCaptionWidth, pstrPrintFieldPrefix)
      intHeaderTop += pintHeaderHeight
      intHeaderBottom = intPageHeight - pintBottomMargin
      ' The body fills the space from below the header down to the bottom margin; the returned
      ' remainder becomes the input for the next page.
      lisKonfig = PrintPdfFormFieldsOnPage(objPage, objFont, lisKonfig, pintLeftMargin, pintRightMargin, intHeaderTop, intHeaderBottom, pintColumnCount, pintColumnSpacing, pintRowSpacing, pintCaptionWidth, pstrPrintFieldPrefix)
    Loop While lisKonfig.Count > 0

    For intIdx As Integer = 0 To objPdfDoc.Pages.Count - 1
      Dim objPage As PdfPage = objPdfDoc.Pages(intIdx)

      Dim strSettings As String = ""
      If pbolPrintDate Then strSettings &= String.Format("Druckdatum: {0:dd.MM.yyyy}", DateTime.Today)
      If pbolPagesCount Then
        ' The footer reads like "Druckdatum: 01.02.2024  Seite: 2-5", with the page number and
        ' total joined by a hyphen.
        strSettings &= String.Format("  Seite: {0:D}-{1:D}", intIdx + 1, objPdfDoc.Pages.Count)
      End If
      If Not String.IsNullOrEmpty(strSettings) Then
        Dim objAppearanceOptions As New PdfStringAppearanceOptions() With {.Font = objFont}
        ' Right-aligned 20 pt from the right edge; portrait at font size 10 gives X = 575 and Y =
        ' 842 - 10 - 20 = 812.
        Dim objswLayoutOptions As New PdfStringLayoutOptions() With {
            .HorizontalAlign = PdfStringHorizontalAlign.Right,
            .X = objPage.Width - 20,
            .Y = objPage.Height - pintFontSize - 20
        }
        objPage.Graphics.DrawString(strSettings, objAppearanceOptions, objswLayoutOptions)
      End If
    Next

    objPdfDoc.Save(pstrPdfFilePath)

  End Sub
  ''' <summary>
  ''' Places fields from the top of the first column downwards, moves to the next column when a
  ''' field would cross the bottom, and returns the unplaced rest when the last column is full. Each
  ''' config gives a read-only caption text box named "lbl" plus the field name, and a value field
  ''' that depends on the data type.
  ''' </summary>
  Private Function PrintPdfFormFieldsOnPage(pPage As PdfPage, pFont As PdfStandardFont, plisKonfig As List(Of Global.Common.VB.Data.Entities.InfoDBKonfig), pintLeftMargin As Integer, pintRightMargin As Integer, pintTop As Integer, pintBottom As Integer, pintColumnCount As Integer, pintColumnSpacing As Integer, pintRowSpacing As Integer, pintCaptionWidth As Integer, pstrPrintFieldPrefix As String) As List(Of Global.Common.VB.Data.Entities.InfoDBKonfig)

    Dim bolMultiColumn As Boolean = pintColumnCount > 1
    ' With font size 10: vertical space 2.5, label height 10 + max(2.5, 6) = 16, and caption
    ' offset 16 - (16 - 10) / 2 = 13.
    Dim dblVSpace As Double = pFont.Size / 4
    Dim dblLabelHeight As Double = pFont.Size + Math.Max(dblVSpace, 6)
    ' Example: a 595-wide page, margins of 30, 2 columns and spacing of 15 give (595 - 60 - 15) /
    ' 2 = 260 per column.
    Dim dblColumnWidth As Double = (pPage.Width - pintLeftMargin - pintRightMargin - (pintColumnCount - 1) * pintColumnSpacing) / pintColumnCount
    Dim dblMultiColumnOffset As Double = dblLabelHeight - (dblLabelHeight - pFont.Size) / 2
    ' Width caps for date and number fields; at font size 10 both are 60 pt.
    Dim dblCharWidth6 As Double = 6 * pFont.Size
    Dim dblMaxNumberFieldWidth As Double = 6 * pFont.Size
    Dim objDefaultFont As New PdfStandardFont(pFont) With {.Bold = True}

    Dim intCurrentColumnNr As Integer = 0
    Dim dblTop As Double = pintTop
    For intIdx As Integer = 0 To plisKonfig.Count - 1
      Dim objKonfig As Global.Common.VB.Data.Entities.InfoDBKonfig = plisKonfig(intIdx)

      ' A 3-line text at size 10 is (10 + 2.5) * 3 = 37.5 high; in multi-column layout the caption
      ' sits above it, adding the offset, 50.5 in total.
      Dim dblWithoutCaptionHeight As Double = If(objKonfig.TextzeilenAnzahl > 1, (pFont.Size + dblVSpace) * objKonfig.TextzeilenAnzahl, dblLabelHeight)
      Dim dblFieldHeight As Double = If(bolMultiColumn, dblWithoutCaptionHeight + dblMultiColumnOffset, dblWithoutCaptionHeight)
      ' The second condition places a field at the top of a column even when it is taller than the
      ' column, so every column takes at least one field.
      If dblTop > pintBottom - dblFieldHeight AndAlso dblTop > pintTop Then
        If intCurrentColumnNr < pintColumnCount - 1 Then                    'Neue Spalte
          intCurrentColumnNr += 1
        Else                                                                'Neue Seite
          ' Returns the fields from the current index on, still in order, for the caller's next
          ' page.
          Return plisKonfig.Skip(intIdx).ToList
        End If
        dblTop = pintTop
      End If
      Dim dblLeft As Double = pintLeftMargin + intCurrentColumnNr * (dblColumnWidth + pintColumnSpacing)
      ' Print fields are named with the given prefix plus Druckfeld; the others take Datenfeld as
      ' their name.
      Dim strPdfFormFieldName As String = If(Not String.IsNullOrEmpty(objKonfig.Druckfeld), pstrPrintFieldPrefix & objKonfig.Druckfeld, objKonfig.Datenfeld)

      Dim objPdfTextBoxField As New PdfTextBoxField("lbl" & strPdfFormFieldName)
      pPage.Fields.Add(objPdfTextBoxField)

      ' In multi-column layout the caption spans the column above the value; in single-column
      ' layout it takes pintCaptionWidth on the left, beside the value.
      Dim objCaptionVisualRectangle As New PdfVisualRectangle() With {
          .Left = dblLeft,
          .Top = dblTop,
          .Width = If(bolMultiColumn, dblColumnWidth, pintCaptionWidth),
          .Height = If(bolMultiColumn, dblMultiColumnOffset, dblWithoutCaptionHeight)
      }
      With objPdfTextBoxField
        .Widgets(0).VisualRectangle = objCaptionVisualRectangle
        .Widgets(0).Font = If(objKonfig.Kopfzeilenfeld, objDefaultFont, pFont)
        .Multiline = objKonfig.TextzeilenAnzahl > 1
        .ReadOnly = True
        .Value = objKonfig.Datenfeld & ":"
      End With
      Dim objVisualRectangle As New PdfVisualRectangle() With {
          .Left = dblLeft,
          .Top = dblTop,
          .Width = dblColumnWidth,
          .Height = dblWithoutCaptionHeight
      }
      ' Single-line print fields in multi-column layout get the shorter caption height instead of
      ' the full label height.
      If Not String.IsNullOrEmpty(objKonfig.Druckfeld) And bolMultiColumn And objKonfig.TextzeilenAnzahl < 2 Then objVisualRectangle.Height = objCaptionVisualRectangle.Height
      If Not bolMultiColumn Then
        objVisualRectangle.Left += pintCaptionWidth
        objVisualRectangle.Width -= pintCaptionWidth
      End If
      If bolMultiColumn Then
        objVisualRectangle.Top += objCaptionVisualRectangle.Height
      End If

      Dim objPdfField As PdfField = Nothing

      Select Case objKonfig.DatentypEnum
        Case Global.Common.VB.Data.Entities.EnumInfoDBDatentyp.Text
          objPdfField = New PdfTextBoxField(strPdfFormFieldName) With {
                .Multiline = objKonfig.TextzeilenAnzahl > 1
              }
          objPdfField.Widgets(0).VisualRectangle = objVisualRectangle
        Case Global.Common.VB.Data.Entities.EnumInfoDBDatentyp.Auswahl
          objPdfField = New PdfComboBoxField(strPdfFormFieldName)
          objPdfField.Widgets(0).VisualRectangle = objVisualRectangle
        Case Global.Common.VB.Data.Entities.EnumInfoDBDatentyp.Checkbox
          objPdfField = New PdfCheckBoxField(strPdfFormFieldName)
          ' Check boxes are square, with the side equal to the row height, and export "Ja" when
          ' checked.
          objPdfField.Widgets(0).VisualRectangle = New PdfVisualRectangle(objVisualRectangle.Left, objVisualRectangle.Top, objVisualRectangle.Height, objVisualRectangle.Height)
          CType(objPdfField.Widgets(0), PdfCheckWidget).ExportValue = "Ja"
          CType(objPdfField.Widgets(0), PdfCheckWidget).CheckStyle = PdfCheckStyle.Circle
        Case Global.Common.VB.Data.Entities.EnumInfoDBDatentyp.Datum
          objPdfField = New PdfTextBoxField(strPdfFormFieldName)
          ' Dates and numbers are at most six font sizes wide, or narrower when the column is
          ' narrower.
          objPdfField.Widgets(0).VisualRectangle = New PdfVisualRectangle(objVisualRectangle.Left, objVisualRectangle.Top, Math.Min(dblCharWidth6, objVisualRectangle.Width), objVisualRectangle.Height)
        Case Global.Common.VB.Data.Entities.EnumInfoDBDatentyp.Nummer
          objPdfField = New PdfTextBoxField(strPdfFormFieldName)
          objPdfField.Widgets(0).VisualRectangle = New PdfVisualRectangle(objVisualRectangle.Left, objVisualRectangle.Top, Math.Min(dblMaxNumberFieldWidth, objVisualRectangle.Width), objVisualRectangle.Height)
      End Select

      ' Data types not listed above get no value field, only their caption.
      If Not IsNothing(objPdfField) Then
        pPage.Fields.Add(objPdfField)
        With objPdfField
          .Widgets(0).Font = pFont
          .Widgets(0).BorderColor = PdfRgbColor.Black
          ' Print fields are drawn without a border and are read-only; the other value fields get
          ' a 1 pt border and stay editable.
          .Widgets(0).BorderWidth = If(String.IsNullOrEmpty(objKonfig.Druckfeld), 1, 0)
          .ReadOnly = Not String.IsNullOrEmpty(objKonfig.Druckfeld)
        End With
      End If
      ' The step uses the unshortened row height plus row spacing, plus the caption offset in
      ' multi-column layout.
      Dim dblSpace As Double = dblWithoutCaptionHeight + pintRowSpacing
      If bolMultiColumn Then dblSpace += dblMultiColumnOffset
      dblTop += dblSpace
    Next

    ' All fields fitted, so an empty remainder ends the caller's page loop.
    Return New List(Of Global.Common.VB.Data.Entities.InfoDBKonfig)
  End Function

End Class
End Namespace
