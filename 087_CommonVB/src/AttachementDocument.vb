' Describes one attachment document by file name, identifiers, URI and codes, and works out its
' MIME type from the file extension each time MimeCode is read.
Imports System.IO
Imports Common.VB.Interfaces

Public Class AttachementDocument

    Private _MimeCode As String

    Public Property Filename As String
    Public Property Id As String
    Public Property Name As String

    Public Property Uri As String

    Public Property TypeCode As String

    Public Property ReferenceTypeCode As String

    Public ReadOnly Property MimeCode As String
        Get
            ' Without a dot in Filename, the previous _MimeCode is returned unchanged. That value
            ' is Nothing until a supported extension has been read.
            If Not String.IsNullOrEmpty(Filename) AndAlso Filename.Contains(".") Then
                ' UCase makes the match case-insensitive. For example, report.Pdf gives .PDF and
                ' maps to application/pdf.
                Select Case UCase(Path.GetExtension(Filename))
                    Case ".PDF"
                        _MimeCode = "application/pdf"

                    Case ".JPG", ".JPEG"
                        _MimeCode = "image/jpeg"

                    Case ".PNG"
                        _MimeCode = "image/png"

                    Case ".CSV"
                        _MimeCode = "text/csv"

                    Case ".XLS", ".XLSX"
                        _MimeCode = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"

                    Case ".ODS"
                        _MimeCode = "application/vnd.oasis.opendocument.spreadsheet"

                    Case Else
                        ' Any other extension throws instead of returning a type. This includes a
                        ' name ending in a dot, whose extension is empty.
                        Throw New NotSupportedException($"Das Dateiformat des Anhangs {Filename} wird nicht unterstützt.")
                End Select
            End If

            Return _MimeCode
        End Get
    End Property

End Class
