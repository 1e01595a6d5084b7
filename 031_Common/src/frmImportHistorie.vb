' Form that, on load, reads the import history through the DataAccess given to its constructor and
' shows it in a grid the user cannot edit, reporting any failure in a message box.
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Public Class frmImportHistorie
    Private ReadOnly _DA As DataAccess

    Public Sub New(ByVal pDA As DataAccess)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DA = pDA

    End Sub

    Private Sub Evt_frmImportHistorie_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim strErrormessage As String = ""
            Dim ImportHistorie As List(Of Classes.ImportHistorienEintrag) = Classes.DataService.GetImportHistorienEintraege(_DA, strErrormessage)
            ' A non-empty error text means the read failed, so the grid is left without a data
            ' source.
            If Not String.IsNullOrEmpty(strErrormessage) Then
                MessageBox.Show("Fehler beim Einlesen der Import-Historie." & vbCrLf & vbCrLf & strErrormessage, "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Me.dgvImportHistorie.RowHeadersVisible = False
            ' Cells enter edit mode only when code starts editing, so users cannot change the
            ' list.
            Me.dgvImportHistorie.EditMode = DataGridViewEditMode.EditProgrammatically
            Me.dgvImportHistorie.DataSource = ImportHistorie

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
End Class
