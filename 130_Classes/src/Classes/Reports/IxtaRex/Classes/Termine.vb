' Keeps a list of calendar entries with duplicates removed by Termin equality, each stored as a
' separate copy. AddTermine merges a batch and then rebuilds the list in StartZeit order.
' FromXElem replaces the whole list from XML and skips the duplicate check.
Imports Common.VB.Dialogs

Namespace Classes.Reports.IxtaRex.Classes
    Public Class Termine

        Public Event DatenAktualisiert()

        Private listCal As List(Of Termin)
        Public ReadOnly Property Liste() As List(Of Termin)
            Get
                Return listCal
            End Get
        End Property

        Public Sub New()
            listCal = New List(Of Termin)
        End Sub

        ''' <summary>
        ''' Adds a copy only if no stored entry equals pTermin by start, end, title and note, so
        ''' later changes to the caller's object don't affect the list. Any exception is shown in an
        ''' error dialog rather than raised.
        ''' </summary>
        Public Sub AddTermin(pTermin As Termin)
            Try
                If IsNothing(listCal.FirstOrDefault(Function(t) t = pTermin)) Then
                    listCal.Add(New Termin)
                    listCal(listCal.Count - 1).Copy(pTermin)
                End If
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub

        Public Sub AddTermine(plisTermine As List(Of Termin))
            Try
                For Each tx As Termin In plisTermine
                    AddTermin(tx)
                Next
                ' OrderBy is stable, so entries with the same start keep their order. The list is
                ' then cleared and refilled through AddTermin, which makes fresh copies.
                Dim sortList = listCal.OrderBy(Function(t) t.StartZeit).ToList
                listCal.Clear()
                For Each tx As Termin In sortList
                    AddTermin(tx)
                Next
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub


        Public Sub FromXElem(pXElem As System.Xml.Linq.XElement)
            Liste.Clear()
            For Each SubElem As Xml.Linq.XElement In pXElem.Elements
                Liste.Add(New Termin)
                Liste(Liste.Count - 1).FromXElem(SubElem)
            Next
        End Sub

    End Class
End Namespace
