' Holds shared sample lists of devices, projects and employees that stay alive for the whole
' process. Only the employee list fills itself: reading Mitarbeiter while its backing field is
' Nothing calls SetDummyMitarbeiter. That method writes the field directly, so it never loops back
' through the getter. Geräte and Projekte stay Nothing until a caller sets them.
Imports Common.VB
Imports Common.VB.Dialogs

Namespace DataObjects
    ''' <summary>
    ''' Shared sample lists. Mitarbeiter fills itself on the first read while it is Nothing.
    ''' </summary>
    Public Class DummyData

        Public Shared Property Geräte As List(Of Gerät)
        Public Shared Property Projekte As List(Of Projekt)
        Public Shared Property Mitarbeiter As List(Of Mitarbeiter)
            Get
                ' Setting Mitarbeiter to Nothing makes the next read rebuild the fixed entries.
                If IsNothing(_Mitarbeiter) Then
                    SetDummyMitarbeiter()
                End If
                Return _Mitarbeiter
            End Get
            Set(value As List(Of Mitarbeiter))
                _Mitarbeiter = value
            End Set
        End Property
        Private Shared _Mitarbeiter As List(Of Mitarbeiter)


        ''' <summary>
        ''' Each call replaces _Mitarbeiter with the eight fixed entries below, discarding any list
        ''' set before.
        ''' </summary>
        Public Shared Function SetDummyMitarbeiter() As List(Of Mitarbeiter)
            Dim Result As New List(Of Mitarbeiter)
            Try
                ' The field is assigned before it is filled. If anything below throws, the error
                ' is shown and the partly filled list is what gets returned.
                _Mitarbeiter = New List(Of Mitarbeiter)
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Mustermann, Karl-Heinz", .Nummer = "0047"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Beispielmann, Uwe", .Nummer = "0051"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Testinger, Jörg", .Nummer = "0052"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Probstmeier, Frank", .Nummer = "0068"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Lorenzen, Frank", .Nummer = "0071"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Kellermann, Walter", .Nummer = "0082"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Brandt, Matthias", .Nummer = "0091"})
                _Mitarbeiter.Add(New Mitarbeiter With {.Name1 = "Vogler, Sven", .Nummer = "0101"})

            Catch Exc As Exception
                CdMsgBox.ShowErr(Exc, "", System.Windows.MessageBoxButton.OK)
            End Try

            ' Returns the same instance the property holds, so changes made by the caller alter
            ' the shared list.
            Return _Mitarbeiter
        End Function

    End Class
End Namespace
