' Wraps an ArbAufRubrik model and exposes its fields for binding, passing reads and writes
' straight through. Change notification comes only from the model: the constructor subscribes to
' the model's PropertyChanged and re-raises each event under the same name. A "Farbe" change also
' raises "FarbeBrush", because that brush is derived from the colour string.
Imports System.ComponentModel
Imports System.Windows.Media
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace ViewModels
    Public Class RubrikViewModel
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Set once in the constructor; every property below dereferences it.
        ''' </summary>
        Private _Model As ArbAufRubrik

        Public ReadOnly Property Model As ArbAufRubrik
            Get
                Return _Model
            End Get
        End Property

        Public Property ArbAufRubrikGUID As String
            Get
                Return Model.ArbAufRubrikGUID
            End Get
            Set(value As String)
                ' The setters raise nothing themselves. Views hear of the change only if the model
                ' raises its own PropertyChanged, which Evt_Model_PropertyChanged forwards.
                Model.ArbAufRubrikGUID = value
            End Set
        End Property

        Public Property Bezeichnung As String
            Get
                Return Model.Bezeichnung
            End Get
            Set(value As String)
                Model.Bezeichnung = value
            End Set
        End Property

        Public Property Farbe As String
            Get
                Return Model.Farbe
            End Get
            Set(value As String)
                Model.Farbe = value
            End Set
        End Property

        Public Property KurzBezeichnung As String
            Get
                Return Model.KurzBezeichnung
            End Get
            Set(value As String)
                Model.KurzBezeichnung = value
            End Set
        End Property

        ''' <summary>
        ''' A new brush is built on every read. Given "Red" or "#FF0000", BrushConverter yields red.
        ''' An empty string, or text it cannot parse, leaves the white default because the exception
        ''' is swallowed.
        ''' </summary>
        Public ReadOnly Property FarbeBrush As Brush
            Get
                Dim bBrush As Brush = New SolidColorBrush(Colors.White)

                If Not String.IsNullOrEmpty(Farbe) Then
                    Try
                        bBrush = CType((New BrushConverter).ConvertFromString(Farbe), Brush)
                    Catch ex As Exception
                    End Try
                End If
                Return bBrush
            End Get
        End Property

        Public Property RecordNr As Integer
            Get
                Return Model.RecordNr
            End Get
            Set(value As Integer)
                Model.RecordNr = value
            End Set
        End Property

#Region "Evenhandler"

        Private Sub Evt_Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

            ' Events from senders that are not an ArbAufRubrik are ignored.
            If Not IsNothing(TryCast(sender, ArbAufRubrik)) Then
                OnPropertyChanged(e.PropertyName)

                Select Case e.PropertyName
                    Case "Farbe"
                        ' FarbeBrush has no setter, so this is how its binding learns that the
                        ' colour string changed.
                        OnPropertyChanged("FarbeBrush")
                End Select

            End If

        End Sub

#End Region

        Public Sub New(pModel As ArbAufRubrik)
            MyBase.New()

            _Model = pModel
            ' The model's event now references this view model, so the view model lives at least
            ' as long as the model does.
            AddHandler pModel.PropertyChanged, AddressOf Evt_Model_PropertyChanged

        End Sub

    End Class
End Namespace
