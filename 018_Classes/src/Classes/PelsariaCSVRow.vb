' Wraps one CSV row, held as a dictionary from string keys to values, together with a selection
' flag. Each property setter passes its name to the inherited OnPropertyChanged, but the
' constructor writes the fields directly and does not.
Imports Common.VB.Classes

Namespace Classes
    Public Class PelsariaCSVRow
        Inherits PropertyChangedBase

        Private _Selected As Boolean
        Private _CSVRowData As Dictionary(Of String, Object)

        Sub New(pdicCSVRowData As Dictionary(Of String, Object), pbolSelected As Boolean)
            _Selected = pbolSelected
            ' Only the dictionary reference is stored, so changes to its entries made elsewhere
            ' show up here without OnPropertyChanged being called.
            _CSVRowData = pdicCSVRowData
        End Sub

        Property CSVRowData As Dictionary(Of String, Object)
            Get
                Return _CSVRowData
            End Get
            Set(value As Dictionary(Of String, Object))
                _CSVRowData = value
                OnPropertyChanged("CSVRowData")
            End Set
        End Property

        Property Selected As Boolean
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                _Selected = value
                OnPropertyChanged("Selected")
            End Set
        End Property
    End Class
End Namespace
