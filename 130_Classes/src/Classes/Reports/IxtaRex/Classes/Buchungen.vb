' Holds the list of open bookings and exposes the sum of outstanding amounts over the dunning
' entries as a bindable property. DatenGeladen raises PropertyChanged for that sum; Clear calls
' it, while FromXElem only refills the list.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Buchungen
        Implements INotifyPropertyChanged

        Private listOP As List(Of Buchung)
        Public Event DatenAktualisiert()


        Public ReadOnly Property [Liste] As List(Of Buchung)
            Get
                Return listOP
            End Get
        End Property

        Public Sub New()
            listOP = New List(Of Buchung)
            Clear()
        End Sub

        Public Sub Clear()
            listOP.Clear()
            DatenGeladen()
        End Sub

        Public ReadOnly Property SummeMahnungen As Double
            Get
                Dim re As Double = 0
                ' Iterates over a copy of the list, so changing the list meanwhile does not break
                ' the loop. Example: a Mahnung with Ausstand 100, a Gewährleistung with 50 and a
                ' Mahnung with 25 sum to 125.
                For Each Buchung In listOP.ToList
                    If Buchung.Buchungsart = Buchung.eBuchungsart.Mahnung Then
                        re += Buchung.Ausstand
                    End If
                Next
                Return re
            End Get
        End Property

        Public Sub DatenGeladen()
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SummeMahnungen"))
        End Sub

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        Public Sub FromXElem(pXElem As XElement)
            Liste.Clear()
            Dim xeBuchungen As IEnumerable(Of XElement) = pXElem.Elements()
            For Each xeBuchung In xeBuchungen
                Liste.Add(New Buchung)
                Liste(Liste.Count - 1).FromXElem(xeBuchung)
            Next
        End Sub

    End Class

End Namespace
