' Shows a Telerik busy indicator with an info text and starts a BackgroundWorker whose DoWork does
' nothing. RunWorkerCompleted therefore follows almost at once and clears IsBusy, unless
' StopBusyIndicator has already done so. The indicator is kept in a shared field, so only the most
' recently started one can be stopped.
Imports Telerik.Windows.Controls

Public Class BusyIndicator

    ''' <summary>
    ''' Set only by StartBusyIndicator; StopBusyIndicator and the completed handler both need it to
    ''' be set first.
    ''' </summary>
    Private Shared _radbsy As RadBusyIndicator


    Public Shared Sub StartBusyIndicator(pradbsyIndicator As RadBusyIndicator, pstrInfoText As String)
        Dim worker As System.ComponentModel.BackgroundWorker

        _radbsy = pradbsyIndicator

        With _radbsy
            .BusyContent = pstrInfoText
            .IsBusy = True
        End With

        worker = New System.ComponentModel.BackgroundWorker
        worker.WorkerReportsProgress = True
        worker.WorkerSupportsCancellation = True
        AddHandler worker.DoWork, AddressOf backgroundWorker_DoWork
        AddHandler worker.ProgressChanged, AddressOf backgroundWorker_ProgressChanged
        AddHandler worker.RunWorkerCompleted, AddressOf backgroundWorker_RunWorkerCompleted
        worker.RunWorkerAsync()

    End Sub

    Public Shared Sub StopBusyIndicator()
        _radbsy.IsBusy = False
    End Sub

    Public Shared Sub backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then
            System.Windows.MessageBox.Show("Abgebrochen...")
        End If
        _radbsy.IsBusy = False
    End Sub

    Public Shared Sub backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
    End Sub


    Public Shared Sub backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

        Dim percent As Integer = e.ProgressPercentage

    End Sub

End Class
