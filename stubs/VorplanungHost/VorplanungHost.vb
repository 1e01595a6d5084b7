' Stand-in for the COM host of PlanerVorplanung.Vorplanung (the planner, not in the repository): on an STA thread it
' creates the form, handles its SelectDate event and calls ShowMe, as the host does through COM; each date the form
' selects is written to standard output. ShowMe returns when the form is hidden (a date picked or the form closed).
Imports PlanerVorplanung

Module VorplanungHost

    <STAThread>
    Sub Main()
        Dim frm As New Vorplanung
        AddHandler frm.SelectDate, Sub(selected As Date) Console.WriteLine("SelectDate " & If(selected = Nothing, "(none)", selected.ToString()))
        frm.ShowMe()
    End Sub

End Module
