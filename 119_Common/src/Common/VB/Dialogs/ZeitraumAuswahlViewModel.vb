' Holds the state of a date-range dialog: a start and end date, a window title, a hint text and a
' nullable result. The two date setters keep the range ordered by moving the other date when a new
' value would cross it. The cancel and accept commands only set DialogResult to False or True.
Option Infer On

Imports Common.VB.Classes
Imports Telerik.Windows.Controls

Namespace Common.VB.Dialogs
    Public Class ZeitraumAuswahlViewModel

        Inherits PropertyChangedBase

#Region " Properties "
        ''' <summary>
        ''' Both commands wrap the private handlers below and ignore their command parameter.
        ''' </summary>
        Public ReadOnly Property AbbrechenCommand As DelegateCommand =
            New DelegateCommand(AddressOf Cmd_Abbrechen)
        Public ReadOnly Property UebernehmenCommand As DelegateCommand =
            New DelegateCommand(AddressOf Cmd_Uebernehmen)

        ''' <summary>
        ''' Both dates start empty; the ordering rule only applies once both have values.
        ''' </summary>
        Private _DatumBis As DateTime? = Nothing
        Private _DatumVon As DateTime? = Nothing
        Private _DialogResult As Boolean? = Nothing
        Private _FensterTitel As String = "Zeitraumauswahl"
        Private _Hinweis As String = "Bitte wählen Sie den gewünschten Zeitraum aus:"

        Public Property DatumBis As DateTime?
            Get
                Return _DatumBis
            End Get
            Set
                ' Nullable.Equals also treats two empty values as equal, so clearing an already
                ' empty date raises nothing.
                If Not Nullable.Equals(Value, _DatumBis) Then
                    _DatumBis = Value

                    Me.OnPropertyChanged("DatumBis")
                    ' bei Werteänderung von einem Datum prüfen ob die Reihenfolge stimmt.
                    ' das frühere Datum wird in das andere Datum geschrieben.
                    If (Me.DatumVon.HasValue And Me.DatumBis.HasValue) Then
                        ' If Von is day 10 and Bis is set to day 5, Von is set to day 5 as well.
                        ' Von's own setter then sees Bis equal to Von and stops, so the calls do
                        ' not recurse further.
                        If (Me.DatumVon.Value > Me.DatumBis.Value) Then
                            Me.DatumVon = Me.DatumBis
                        End If
                    End If
                End If
            End Set
        End Property
        Public Property DatumVon As DateTime?
            Get
                Return _DatumVon
            End Get
            Set
                If Not Nullable.Equals(Value, _DatumVon) Then
                    _DatumVon = Value

                    Me.OnPropertyChanged("DatumVon")
                    ' bei Werteänderung von einem Datum prüfen ob die Reihenfolge stimmt.
                    ' das spätere Datum wird in das andere Datum geschrieben.
                    If (Me.DatumVon.HasValue And Me.DatumBis.HasValue) Then
                        ' If Bis is day 20 and Von is set to day 25, Bis follows to day 25; Bis's
                        ' setter then finds the two dates equal and changes nothing more.
                        If (Me.DatumBis.Value < Me.DatumVon.Value) Then
                            Me.DatumBis = Me.DatumVon
                        End If
                    End If
                End If
            End Set
        End Property
        Public Property DialogResult As Boolean?
            Get
                Return _DialogResult
            End Get
            Set
                ' Unlike the other setters there is no equality check, so setting the same result
                ' again still raises the event.
                _DialogResult = Value
                Me.OnPropertyChanged("DialogResult")
            End Set
        End Property
        Public Property FensterTitel As String
            Get
                Return _FensterTitel
            End Get
            Set
                ' Nothing is stored as given here, without turning it into an empty string.
                If Not String.Equals(Value, Me._FensterTitel) Then
                    Me._FensterTitel = Value
                    Me.OnPropertyChanged("FensterTitel")
                End If
            End Set
        End Property
        Public Property Hinweis As String
            Get
                Return _Hinweis
            End Get
            Set
                If Not String.Equals(Value, Me._Hinweis) Then
                    Me._Hinweis = Value
                    Me.OnPropertyChanged("Hinweis")
                End If
            End Set
        End Property

#End Region

#Region " Methoden "

        ''' <summary>
        ''' Cancel sets the result to False and accept sets it to True; neither one checks the
        ''' dates.
        ''' </summary>
        Private Sub Cmd_Abbrechen(ByVal commandParameter As Object)
            Me.DialogResult = False
        End Sub
        Private Sub Cmd_Uebernehmen(ByVal commandParameter As Object)
            Me.DialogResult = True
        End Sub

#End Region

    End Class
End Namespace
