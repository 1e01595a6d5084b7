' Shows a grid of the given photo files, with every row starting selected. Each row's note text is
' an optional creation date followed by the contents of a sidecar file that has the photo's name
' with a .PHOAPP extension. OK only closes the window, and the clear link unchecks every row and
' then rebinds.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Public Class PhotoAuflistung

    Public Sub New(ByVal pBilderInfos As List(Of FileInfo), Optional pbolMitDatum As Boolean = True)

        InitializeComponent()

        'Datenobjekt auf Basis des FileInfo der Fotos aufstellen
        Dim objList As New List(Of DataObjectPhotoAuflistung)

        For Each ImgInfo In pBilderInfos
            Dim FotoDatum As String = String.Empty

            ' The date is formatted as day.month.year, and the two trailing line breaks leave a
            ' blank line before any note text.
            If pbolMitDatum = True Then FotoDatum = vbCrLf & "Datum: " & CDate(ImgInfo.CreationTime).ToString("dd.MM.yyyy") & vbCrLf & vbCrLf

            Dim strNotizFilePath As String = ImgInfo.FullName
            ' Cuts at the last dot of the full path, so C:\f\a.jpg becomes C:\f\a.PHOAPP.
            strNotizFilePath = strNotizFilePath.Substring(0, strNotizFilePath.LastIndexOf(".")) & ".PHOAPP"

            If IO.File.Exists(strNotizFilePath) = True Then
                Dim FileReader As New System.IO.StreamReader(strNotizFilePath)
                Dim Zwischenzeile = FileReader.ReadToEnd
                FileReader.Close()

                ' A note file holding only whitespace adds nothing to the text.
                If Not String.IsNullOrWhiteSpace(Zwischenzeile.Trim) Then
                    FotoDatum &= Zwischenzeile & vbCrLf
                End If

            End If

            objList.Add(New DataObjectPhotoAuflistung() With {.IsSelected = True, .Notizen = FotoDatum, .ImageSource = ImgInfo.FullName})
        Next


        radgrdFotoÜbersicht.ItemsSource = objList

    End Sub

    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
        Me.Close()
    End Sub

    Private Sub hypAuswahlLöschen_Click(sender As Object, e As RoutedEventArgs) Handles hypAuswahlLöschen.Click
        For Each el In CType(radgrdFotoÜbersicht.ItemsSource, IEnumerable)
            CType(el, DataObjectPhotoAuflistung).IsSelected = False
        Next

        ' The row objects raise no change notifications, so the grid is rebound to show the
        ' cleared checkboxes.
        radgrdFotoÜbersicht.Rebind()
    End Sub

End Class
