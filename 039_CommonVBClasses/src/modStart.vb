' StarteDrucken reads the firm and user numbers from the command line into AppSettings, then hands
' one shared clsDrucken instance to both the CD form object and frmDrucken before showing the
' form.
Imports System.Environment


Module modStart

    Private MyPrintClass As New clsDrucken()
    Private MyCDFormular As New clsEintragCDFormular()

    Public Sub StarteDrucken()

        LeseKommandozeilenparameter()
        Init()

    End Sub

    Private Sub LeseKommandozeilenparameter()
        Dim args As String()
        args = {"", "", "", ""}
        Dim strNext As String
        Dim intNext As Integer = 0

        ' Index 0 of GetCommandLineArgs is the program path and is skipped, so args(1) and args(2)
        ' hold the first two real arguments.
        For Each strNext In GetCommandLineArgs()
            If intNext <> 0 Then
                args(intNext) = strNext
            End If
            intNext = intNext + 1
        Next

        'Auslesen der Kommandozeilenparameter
        AppSettings.FirmenNr = args(1)
        ' CInt fails on a missing or non-numeric user number.
        AppSettings.BenutzerNr = CInt(args(2))

    End Sub

    Private Sub Init()

        MyCDFormular.cDrucken = MyPrintClass
        frmDrucken.cDrucken = MyPrintClass
        frmDrucken.cCDFormular = MyCDFormular
        frmDrucken.TopLevel = True
        frmDrucken.Show()

    End Sub

End Module
