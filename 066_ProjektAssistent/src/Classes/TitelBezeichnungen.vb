' Keeps an ordered list of title names in the "Titelbezeichnungen" section of Daten\konfig.ini,
' under the path given to the constructor. Load reads keys 1, 2, 3 and onward until one is
' missing. Save clears the section and rewrites the list under consecutive keys starting at 1,
' which is the numbering Load expects.
Namespace Classes
Public Class TitelBezeichnungen
    Private Property VelvelorPfad As String = ""
    Private ReadOnly Property IniDateiPfad As String
        Get
            Return System.IO.Path.Combine(Me.VelvelorPfad, "Daten\konfig.ini")
        End Get
    End Property

    Public Property Bezeichnungen As Generic.List(Of String) = New Generic.List(Of String)

    Public Sub New(ByVal pstrVelvelorPfad As String)
        Me.VelvelorPfad = pstrVelvelorPfad
    End Sub

    Public Sub Load()
        Me.Bezeichnungen.Clear()
        Try
            Dim gefBez As String = ""
            Dim index As Integer = 0
            ' The loop stops at the first key that returns the "[not found]" default, so keys 1, 2
            ' and 4 load only the first two. An empty value is skipped but does not stop the loop.
            Do
                index += 1
                gefBez = Common.Classes.IniFileHelper.ReadFromIni("Titelbezeichnungen", index.ToString,
                                                                   "[not found]", IniDateiPfad)
                If (Not String.IsNullOrEmpty(gefBez)) And (Not gefBez = "[not found]") Then
                    Bezeichnungen.Add(gefBez)
                End If
            Loop Until gefBez = "[not found]"
        Catch ex As Exception
            Common.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub Save()
        Try
            ' Erstmal alles löschen
            Common.Classes.IniFileHelper.ClearSection("Titelbezeichnungen", IniDateiPfad)
            ' Clearing first removes keys beyond the new count, so a shorter list leaves no old
            ' entries for Load to pick up.
            For i As Integer = 0 To Me.Bezeichnungen.Count - 1
                Common.Classes.IniFileHelper.WriteToIni("Titelbezeichnungen", (i + 1).ToString, Me.Bezeichnungen(i), IniDateiPfad)
            Next
        Catch ex As Exception
            Common.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
End Class
End Namespace
