''' <summary>
''' Lists the command-line actions and form-field export formats, each parsed from its member name.
''' </summary>
Public Enum Action
	AddAttachmentsToPdf
	CreateZugferdPdf
	ExportAttachments
	ExportFormFields
	ExportHtmlToPdf
	ExportText
	Merge
	SetBackgroundPage
End Enum

Public Enum FormFieldFormat
	XML
	XFDF
	FDF
End Enum
