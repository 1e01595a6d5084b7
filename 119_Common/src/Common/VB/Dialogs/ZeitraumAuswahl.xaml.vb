Option Infer On

Namespace Common.VB.Dialogs
    Public Class ZeitraumAuswahl

        ''' <summary>
        ''' Loads the XAML, which also creates the ZeitraumAuswahlViewModel used as the DataContext.
        ''' </summary>
        Public Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

    End Class
End Namespace
