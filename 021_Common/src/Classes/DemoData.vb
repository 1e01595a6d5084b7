' Imports demo devices from an XML file in the "Demodaten" folder beside the executable, and
' removes them again. Import checks that the folder and file exist and reads the devices through
' ReadXMLDemoData. It drops devices whose ID already exists in ProjektData.Geräte, numbers the
' rest after the highest existing Nummer, resolves their picture paths, stores them and reloads
' ProjektData.Geräte. Reset deletes devices whose ID starts with "D0" and reloads the list the
' same way. Both methods report each step through the shared DemoInfoEvent, and on an exception
' they show an error dialog and return False.
Imports System.IO
Imports Common.VB.Dialogs

Namespace Classes
Public Class DemoData

    ''' <summary>
    ''' The message text travels as the event's sender, as a String, so handlers must read it from
    ''' there. EventArgs carries nothing.
    ''' </summary>
    Public Shared Event DemoInfoEvent As EventHandler


    Public Shared Function Import() As Boolean
        Try
            ' Each run opens with an empty message, raised before any status text.
            RaiseEvent DemoInfoEvent(String.Empty, EventArgs.Empty)
            Dim sPathDemoData As String = EXEPath & "\" & "Demodaten"
            If Not Directory.Exists(sPathDemoData) Then
                RaiseEvent DemoInfoEvent("Ordner: " & sPathDemoData & " liegt nicht vor. Dieser wird durch die Installation von WinControl erstellt.", EventArgs.Empty)
                Return False
            Else
                RaiseEvent DemoInfoEvent("Ordner: " & sPathDemoData & " liegt vor.", EventArgs.Empty)
            End If
            Dim sDateiDemoData As String = sPathDemoData & "\" & "Demodaten.xml"
            If Not File.Exists(sDateiDemoData) Then
                RaiseEvent DemoInfoEvent("Demodaten: " & sDateiDemoData & " liegt nicht vor. Diese Datei wird durch die Installation von WinControl kopiert.", EventArgs.Empty)
                Return False
            Else
                RaiseEvent DemoInfoEvent("Demodaten: " & sDateiDemoData & " liegt vor.", EventArgs.Empty)
            End If

            Dim lstGeräte_Neu As New List(Of DataObjects.Gerät)
            Dim psFehler As String = String.Empty
            ' Read errors come back as text in psFehler rather than as an exception, and any
            ' non-empty text aborts the import.
            ReadXMLDemoData(sDateiDemoData, lstGeräte_Neu, psFehler)

            If Not String.IsNullOrEmpty(psFehler) Then
                RaiseEvent DemoInfoEvent("die XML-Datei konnte nicht importiert werden." & "Fehlermeldung: " & psFehler, EventArgs.Empty)
                Return False
            Else
                RaiseEvent DemoInfoEvent("korrektes Format der XML-Datei.", EventArgs.Empty)
            End If

            Dim lstGeräte_Ist As List(Of DataObjects.Gerät) = ProjektData.Geräte
            ' Geräte die bereits vorhanden sind aus der Liste entfernen
            For Each gerät In lstGeräte_Neu
                ' Devices are matched on the ID alone, and devices that are already present are
                ' skipped rather than updated.
                If Not IsNothing(lstGeräte_Ist.Find(Function(f) f.TomTomID = gerät.TomTomID)) Then
                    gerät.Exist = True
                Else
                    gerät.Exist = False
                End If
            Next
            lstGeräte_Neu.RemoveAll(Function(f) f.Exist = True)
            ' neue Geräte importieren
            If lstGeräte_Neu.Count > 0 Then

                '#########################################################

                Dim _MaxNummer As Integer = 0
                ' Max would throw on an empty list, hence the guard. For example, with existing
                ' numbers 3 and 7, two new devices get 8 and 9.
                If lstGeräte_Ist.Count > 0 Then _MaxNummer = lstGeräte_Ist.Max(Function(f) f.Nummer)

                For Each gerät In lstGeräte_Neu
                    _MaxNummer += 1
                    gerät.Nummer = _MaxNummer
                    ' Bilder der Geräte importieren
                    If Not String.IsNullOrEmpty(gerät.BildPfad) Then
                        ' BildPfad from the XML is a file name relative to the BilderGeräte
                        ' subfolder. It is replaced by the full path, or cleared if the file is
                        ' missing, so the device is still imported without a picture.
                        Dim sPath = sPathDemoData & "\" & "BilderGeräte" & "\" & gerät.BildPfad.Trim
                        If Not File.Exists(sPath) Then
                            RaiseEvent DemoInfoEvent("Bild des Gerätes (" & gerät.Bezeichnung & "): " & sPath & " liegt nicht vor.", EventArgs.Empty)
                            gerät.BildPfad = String.Empty
                        Else
                            gerät.BildPfad = sPath
                        End If
                    End If
                Next

                ProjektData.SetDataGerätStamm(lstGeräte_Neu, False)
                ' The list is reloaded after saving so that the cached ProjektData.Geräte includes
                ' the devices just stored.
                ProjektData.Geräte = ProjektData.GetDataFahrzeugeMaschinen(False, True)
                '#########################################################


                RaiseEvent DemoInfoEvent(lstGeräte_Neu.Count.ToString & " Geräte wurden erfolgreich importiert.", EventArgs.Empty)
                ' True only when at least one device was imported. If every device already
                ' existed, the result is False.
                Return True
            Else
                RaiseEvent DemoInfoEvent("Alle Geräte aus der Demo-Datei wurden bereits importiert.", EventArgs.Empty)
                Return False
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        End Try

    End Function

    Public Shared Function Reset() As Boolean
        Try
            RaiseEvent DemoInfoEvent(String.Empty, EventArgs.Empty)

            ' Demo devices are recognised only by the ID prefix "D0".
            Dim lst As List(Of DataObjects.Gerät) = ProjektData.Geräte.FindAll(Function(f) f.TomTomID.StartsWith("D0"))

            If lst.Count = 0 Then
                RaiseEvent DemoInfoEvent("es liegen keine Demo-Gerätedaten vor.", EventArgs.Empty)
                ' Having nothing to delete counts as success.
                Return True

            End If

            Dim psFehler As String = String.Empty
            ' The list is reloaded and True returned whether or not the deletion succeeded. A
            ' failure is only reported through the event.
            If ProjektData.DeleteGeräteStamm(lst, psFehler) Then
                RaiseEvent DemoInfoEvent(lst.Count.ToString & " Demo-Geräte wurden gelöscht.", EventArgs.Empty)
            Else
                RaiseEvent DemoInfoEvent("Fehler beim Löschen der Demo-Geräte." & "Fehlermeldung: " & psFehler, EventArgs.Empty)
            End If

            ProjektData.Geräte = ProjektData.GetDataFahrzeugeMaschinen(False, True)
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        End Try
    End Function

End Class
End Namespace
