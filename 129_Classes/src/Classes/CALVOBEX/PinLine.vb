' Groups ball pins with the polyline drawn between them, and derives a joined name and numeric pin
' labels from the pins' text.
Imports Calvobex.GoogleMap

Namespace Classes.CALVOBEX
  Public Class PinLine

    Public Const NamePropertyName = "Name"

#Region "Properties: NonPersistent"

    Public ReadOnly Property Name As String
      Get
        Dim strName As String
        Dim strSeperator As String = "-"
        ' Joins pin texts in list order with hyphens, so pins "A1" and "B2" give "A1-B2"; an empty
        ' list gives an empty string.
        strName = String.Join(strSeperator, Me.Pins.Select(Function(m) m.Text))
        Return strName
      End Get
    End Property

#End Region

#Region "Properties: Persistent"

    Public Property Pins As New List(Of Features.Markers.BallPin)

    Public Property Line As Features.Polyline

#End Region

#Region "Methods: Get"

    Public Function GetPinNumber(pintIndex As Integer) As Integer

      Dim intReturn As Integer = 0

      If Not IsNothing(Me.Pins) Then

        If pintIndex < Me.Pins.Count Then
          ' Drops the first character of the pin text and converts the rest, so "P12" gives 12; an
          ' index past the end returns 0.
          intReturn = CInt(Mid(Me.Pins(pintIndex).Text, 2))
        End If

      End If

      Return intReturn

    End Function

#End Region

  End Class
End Namespace
