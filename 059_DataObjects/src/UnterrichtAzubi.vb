''' <summary>
''' Plain data holder: three auto-properties plus a GUID property whose explicit backing field
''' stores any string unchecked, nothing generated.
''' </summary>
Public Class UnterrichtAzubi
    Public Property Name1 As String
    Public Property Nummer As String
    Public Property UnterrichtForm As Integer

    Private _GUID As String
    Public Property GUID() As String
        Get
            Return Me._GUID
        End Get
        Set(ByVal value As String)
            Me._GUID = value
        End Set
    End Property
End Class
