''' <summary>
''' Holds one form-list entry, made of a number, entry text, area and list path, and builds the
''' entries of the employee list area. GetEintragCDFormular reads the "Mitarbeiter-Mitarbeiterliste"
''' section of the company's form file through the clsDrucken in cDrucken, which must be set first.
''' It turns each non-empty ";"-separated value into an entry and adjusts the drive letter of its
''' path.
''' </summary>
Public Class clsEintragCDFormular

    Private _cDrucken As clsDrucken
    Property cDrucken() As clsDrucken
        Get
            Return _cDrucken
        End Get
        Set(ByVal value As clsDrucken)
            _cDrucken = value
        End Set
    End Property

    Private _LfdNr As Integer
    Property LfdNr() As Integer
        Get
            Return _LfdNr
        End Get
        Set(ByVal value As Integer)
            _LfdNr = value
        End Set
    End Property
    Private _Eintrag As String
    Property Eintrag() As String
        Get
            Return _Eintrag
        End Get
        Set(ByVal value As String)
            _Eintrag = value
        End Set
    End Property
    Private _Bereich As String
    Property Bereich() As String
        Get
            Return _Bereich
        End Get
        Set(ByVal value As String)
            _Bereich = value
        End Set
    End Property
    Private _Liste As String
    Property Liste() As String
        Get
            Return _Liste
        End Get
        Set(ByVal value As String)
            _Liste = value
        End Set
    End Property

    Function GetEintragCDFormular() As List(Of clsEintragCDFormular)
        Try
            Dim Ausgewählt As String()

            ' ReadListenIni ends every value with ";", so the split always yields a trailing empty
            ' element, which the loop skips.
            Ausgewählt = cDrucken.ReadListenIni(AppSettings.VelvelorPathServer & "Listen\cdformula." & AppSettings.FirmenNr, "Mitarbeiter-Mitarbeiterliste").Split(";")

            Dim myList As New List(Of clsEintragCDFormular)
            Dim Zaehlung As Integer = 0

            For Each eintrag As String In Ausgewählt
                ' Counting before the emptiness check makes LfdNr the 1-based position in the
                ' split list, gaps included.
                Zaehlung += 1
                If eintrag.Length > 0 Then
                    Dim Ausgewählte As New clsEintragCDFormular

                    Ausgewählte.LfdNr = Zaehlung

                    Ausgewählte.Bereich = "Mitarbeiter-Mitarbeiterliste"
                    ' Example: "Name,H:\F\a.rpt,1" gives Eintrag "Name" and Liste "H:\F\a.rpt",
                    ' and the text after the last comma is dropped. A value with fewer than two
                    ' commas makes Substring throw. The Catch then returns an empty list for the
                    ' whole section.
                    Ausgewählte.Eintrag = eintrag.Substring(0, eintrag.IndexOf(","))
                    Ausgewählte.Liste = eintrag.Substring(eintrag.IndexOf(",") + 1, eintrag.LastIndexOf(",") - eintrag.IndexOf(",") - 1)
                    ' Korrektur Pfad: Pfadliste wird immer mit RootDrivePath "H:\" ergänzt
                    ' es kann aber auch ein UNCPath dort stehen (besonders Gemeinschaftsnutzung)
                    If Left(AppSettings.VelvelorPathServer, 1) <> "\" Then
                        ' A UNC server path (leading "\") leaves Liste unchanged. With
                        ' "D:\Velvelor\", an entry "H:\F\a.rpt" becomes "D:\F\a.rpt".
                        If Mid(AppSettings.VelvelorPathServer, 2, 2) = ":\" Then
                            ' VelvelorPath beginnt mit Laufwerksbuchstaben
                            If Mid(Ausgewählte.Liste, 2, 2) = ":\" Then
                                ' setze Laufwerksbuchstabe aus Velvelor-Pfad statt H: 
                                Ausgewählte.Liste = Left(AppSettings.VelvelorPathServer, 1) & Mid(Ausgewählte.Liste, 2)
                            End If
                        End If
                    End If
                    myList.Add(Ausgewählte)
                End If
            Next
            Return myList
        Catch ex As Exception
            ' Any failure, including an unset cDrucken, shows the error and yields an empty list
            ' rather than Nothing.
            MessageBox.Show("Fehler: " & ex.Message & vbCrLf & ex.Source, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return New List(Of clsEintragCDFormular)

        End Try

    End Function

End Class
