''' <summary>
''' Start of the Pelsaria import/export window (AlvaRia.exe Key=Value ...): the part has no
''' Application.xaml, so this creates the WPF application and shows MainWindow.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim app As New Application()
        app.Run(New MainWindow())
    End Sub

End Module
