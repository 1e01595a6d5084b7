Imports iTextSharp.text.pdf

''' <summary>
''' Definition of a form field of a template: its name, its type and, for a radio group, the names (export values) of its buttons.
''' </summary>
Public Class FormFieldDef

    Public Property Name As String
    Public Property FieldType As FieldType
    Public Property RadioButtonNames As New List(Of String)
    Public Property Page As PageDef

    Public Sub InitByPdfReader(ByVal pdfR As PdfReader, ByVal pstrName As String)
        Name = pstrName
        ' The field types of AcroFields (FIELD_TYPE_NONE … FIELD_TYPE_COMBO) are numbered as FieldType.
        FieldType = CType(pdfR.AcroFields.GetFieldType(pstrName), FieldType)
        If FieldType = FieldType.RADIO_BUTTON Then
            RadioButtonNames = pdfR.AcroFields.GetAppearanceStates(pstrName).Where(Function(s) s <> "Off").ToList
        End If
    End Sub

End Class
