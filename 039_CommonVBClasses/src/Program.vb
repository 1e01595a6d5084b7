''' <summary>
''' Start of the print module as its host starts it: "DruckModul.exe &lt;FirmenNr&gt; &lt;BenutzerNr&gt;" (FirmenNr as the
''' company's database and list file name it, e.g. 001). StarteDrucken reads both and shows the print window, which the
''' message loop then runs.
''' </summary>
Module Program

    Sub Main()
        modStart.StarteDrucken()
        Application.Run(frmDrucken)
    End Sub

End Module
