' Wraps one project position for the WPF view. It keeps its own Projek_Position2, exposes its
' fields as change-notifying properties, and owns an observable list of AufmassPosViewModel
' entries whose Menge values add up to GesamtMenge. The constructor attaches a CollectionChanged
' handler, and every added entry gets a PropertyChanged handler, so adding entries or changing an
' entry's Menge raises PropertyChanged for GesamtMenge. New entries get their keys and numbering
' from the shared MainWindowViewModel before they are wrapped. UpdateInDB writes the rounded total
' into IstMenge or SollMenge and then stores the position.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Namespace Classes.ViewModels
    Public Class ProjektPosViewModel
        Implements INotifyPropertyChanged

#Region "Properties"

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Created in the constructor and filled through Copy; the string properties below read and
        ''' write it directly, so it must exist before any of them is used.
        ''' </summary>
        Private _Projek_Position2 As Projek_Position2
        Public Property Projek_Position2() As Projek_Position2
            Get
                Return _Projek_Position2
            End Get
            Set(ByVal value As Projek_Position2)
                _Projek_Position2 = value
            End Set
        End Property

        Private _AufmassPositionen As ObservableCollection(Of AufmassPosViewModel)
        ''' <summary>
        ''' The lock covers only reading and replacing the reference, not changes to the
        ''' collection's contents. Only the constructor attaches the CollectionChanged handler, so a
        ''' collection assigned later through this setter raises no GesamtMenge updates.
        ''' </summary>
        Public Property AufmassPositionen As ObservableCollection(Of AufmassPosViewModel)
            Get
                SyncLock Me
                    Return _AufmassPositionen
                End SyncLock
            End Get
            Set(value As ObservableCollection(Of AufmassPosViewModel))
                SyncLock Me
                    _AufmassPositionen = value
                End SyncLock
            End Set
        End Property

        Public Property Bezeichnung As String
            Get
                Return _Projek_Position2.Bezeichnung
            End Get
            Set(value As String)
                ' Like the other string wrappers, the setter returns early on an unchanged value
                ' to avoid redundant notifications; VB string "=" treats Nothing and "" as equal,
                ' so switching between them raises nothing.
                If value = Bezeichnung Then Return
                _Projek_Position2.Bezeichnung = value
                OnPropertyChanged("Bezeichnung")
            End Set
        End Property

        Private _IstSelektiert As Boolean
        Public Property IstSelektiert As Boolean
            Get
                Return _IstSelektiert
            End Get
            Set(value As Boolean)
                If value = IstSelektiert Then Return
                _IstSelektiert = value
                OnPropertyChanged("IstSelektiert")
            End Set
        End Property


        ''' <summary>
        ''' Nicht eigentliches Positionsobjekt sondern Logik-Eigenschaft
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property GesamtMenge As Double
            Get
                ' Rounds the sum of all entries' Menge to MainWindowViewModel.Nachkommastellen
                ' places, with halves going away from zero: with 2 places a sum of 1.125 gives
                ' 1.13, not 1.12. There is no backing field, so the total is recomputed on every
                ' read.
                Return Math.Round(GetAufmassPosMengenSumme, MainWindowViewModel.Nachkommastellen, MidpointRounding.AwayFromZero)
            End Get
        End Property

        Private _MainWindowViewModel As MainWindowViewModel
        Public ReadOnly Property MainWindowViewModel As MainWindowViewModel
            Get
                Return _MainWindowViewModel
            End Get
        End Property

        Public ReadOnly Property IstAufmassEingabeErlaubt As Boolean
            Get
                ' Measurement input is allowed only for PosArt A, L or M, in any letter case; null
                ' or empty PosArt gives False.
                If Not String.IsNullOrEmpty(PosArt) Then
                    If PosArt.Equals("A", StringComparison.InvariantCultureIgnoreCase) Then Return True
                    If PosArt.Equals("L", StringComparison.InvariantCultureIgnoreCase) Then Return True
                    If PosArt.Equals("M", StringComparison.InvariantCultureIgnoreCase) Then Return True
                End If
                Return False
            End Get
        End Property

        Public Property PosNr As String
            Get
                Return _Projek_Position2.PosNr
            End Get
            Set(value As String)
                If value = PosNr Then Return
                _Projek_Position2.PosNr = value
                OnPropertyChanged("PosNr")
            End Set
        End Property

        Public Property Nr As String
            Get
                Return _Projek_Position2.Nr
            End Get
            Set(value As String)
                If value = Nr Then Return
                _Projek_Position2.Nr = value
                OnPropertyChanged("Nr")

            End Set
        End Property

        Public Property PosArt As String
            Get
                Return _Projek_Position2.PosArt
            End Get
            Set(value As String)
                If value = PosArt Then Return
                _Projek_Position2.PosArt = value
                OnPropertyChanged("PosArt")
                ' IstAufmassEingabeErlaubt is derived from PosArt, so its bindings must be told to
                ' re-read it as well.
                OnPropertyChanged("IstAufmassEingabeErlaubt")
            End Set
        End Property

        Public Property PrjNr As String
            Get
                Return _Projek_Position2.PrjNr
            End Get
            Set(value As String)
                If value = PrjNr Then Return
                _Projek_Position2.PrjNr = value
                OnPropertyChanged("PrjNr")
            End Set
        End Property

        Public Property Schluessel As String
            Get
                Return _Projek_Position2.Schluessel
            End Get
            Set(value As String)
                If value = Schluessel Then Return
                _Projek_Position2.Schluessel = value
                OnPropertyChanged("Schluessel")
            End Set
        End Property

#End Region

#Region "EventHandler"
        Public Sub AufmassPositionen_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

            ' Runs for any add, remove, replace or reset, since each of these can change the
            ' total.
            OnPropertyChanged("GesamtMenge")

        End Sub

        Public Sub AufmassPosition_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            ' String.Equals compares ordinally and case-sensitively, so only an exact "Menge"
            ' change refreshes the total.
            If String.Equals(e.PropertyName, "Menge") Then

                OnPropertyChanged("GesamtMenge")
            End If

        End Sub

#End Region

#Region "Methods"

        Public Sub New(pProjektPos As Projek_Position2, pMainWindowViewModel As MainWindowViewModel)
            Try
                _Projek_Position2 = New Projek_Position2
                _Projek_Position2.Copy(pProjektPos)
                _MainWindowViewModel = pMainWindowViewModel
                ' On a fresh instance this is a no-op, because the guard sees the default False,
                ' so no event is raised.
                IstSelektiert = False

                Me.AufmassPositionen = New ObservableCollection(Of AufmassPosViewModel)
                ' The handler is attached before any entries are added, so every Add below already
                ' announces a new GesamtMenge.
                AddHandler Me.AufmassPositionen.CollectionChanged, AddressOf AufmassPositionen_CollectionChanged

                ' The entries come from the passed pProjektPos, not from the new instance; any
                ' error is shown and swallowed, which leaves a partly built object.
                Me.AddAufmassPositionen(pProjektPos.AufmassPositionen)

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.New()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Public Sub AddAufmassPosition(pAufmassPos As Projek_AufmassPosition, pdblMenge As Double)
            Try
                ' A RecordNr of zero or less marks an entry that gets its keys here: project
                ' number and user from the main view model, Schluessel from this position, and
                ' AufmassNr from GetMaxAufmassNr. Entries with a positive RecordNr keep their own
                ' values.
                If pAufmassPos.RecordNr <= 0 Then
                    pAufmassPos.PrjNr = Me.MainWindowViewModel.PrjNr
                    pAufmassPos.Schluessel = Me.Schluessel
                    pAufmassPos.Benutzer = Me.MainWindowViewModel.Benutzer

                    pAufmassPos.AufmassNr = Me.MainWindowViewModel.GetMaxAufmassNr
                    ' Gives the next line within that AufmassNr: if new entries with it already
                    ' have Zeile 1 and 2, this one gets 3; if there are none, it gets 1.
                    pAufmassPos.Zeile = Me.GetMaxAufmassZeile(pAufmassPos.AufmassNr) + 1
                End If
                Dim oAufmasPosViewModel As New AufmassPosViewModel(pAufmassPos, Me, pdblMenge)
                ' Subscribing before the Add means later Menge changes on this entry refresh
                ' GesamtMenge; the Add itself raises CollectionChanged.
                AddHandler oAufmasPosViewModel.PropertyChanged, AddressOf AufmassPosition_PropertyChanged
                Me.AufmassPositionen.Add(oAufmasPosViewModel)

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.AddAufmassPosition()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Public Sub AddAufmassPositionen(plisAufmassPositionen As List(Of Projek_AufmassPosition))
            Try

                For Each oAufmassPos As Projek_AufmassPosition In plisAufmassPositionen
                    ' For the Double parameter, Nothing converts to 0.0. Failures are caught
                    ' inside AddAufmassPosition, so the loop carries on with the next entry.
                    Me.AddAufmassPosition(oAufmassPos, Nothing)
                Next

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.AddAufmassPositionen()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Public Sub AddWinCAD3DAufmass(ByVal oWinCAD3DAufmass As WinCAD3DAufmass)
            Try
                ' A new entry that takes name and formula from the CAD record; its quantity is
                ' MengeKalkuliert, that is TypFaktor times Menge.
                Dim oAufmassPosition As New Projek_AufmassPosition
                oAufmassPosition.Bezeichnung = oWinCAD3DAufmass.Name
                oAufmassPosition.Berechnung = oWinCAD3DAufmass.Formel
                Me.AddAufmassPosition(oAufmassPosition, oWinCAD3DAufmass.MengeKalkuliert)

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.AddWinCAD3DAufmass()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Public Sub AddWinCAD3DAufmasse(ByVal plisWinCAD3DAufmasse As List(Of WinCAD3DAufmass))
            Try
                For Each oCAD3DAufmass As WinCAD3DAufmass In plisWinCAD3DAufmasse
                    Me.AddWinCAD3DAufmass(oCAD3DAufmass)
                Next

            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.AddWinCAD3DAufmasse()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Public Function GetAufmassPosMengenSumme() As Double
            GetAufmassPosMengenSumme = 0
            Try

                Dim dblaTemp As Double()
                ' An empty list leaves the result at 0, and an exception shows a message and
                ' returns 0.
                dblaTemp = (From apvm As AufmassPosViewModel In Me.AufmassPositionen
                            Select apvm.Menge
                           ).ToArray

                If dblaTemp.Count > 0 Then
                    GetAufmassPosMengenSumme = dblaTemp.Sum
                End If
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.GetAufmassPosMengenSumme()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Function

        Private Function GetMaxAufmassZeile(pintAufmassNr As Integer) As Integer
            GetMaxAufmassZeile = 0
            Try
                Dim intaTemp As Integer()
                ' Only entries flagged IstNeu with the given AufmassNr count; with none, the
                ' result is 0, so the caller's +1 starts numbering at 1.
                intaTemp = (From ap As AufmassPosViewModel In Me.AufmassPositionen
                            Where ap.IstNeu AndAlso ap.AufmassNr = pintAufmassNr
                            Select ap.Zeile
                           ).ToArray
                If intaTemp.Count > 0 Then
                    GetMaxAufmassZeile = intaTemp.Max
                End If
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.GetMaxAufmassZeile()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Function

        Public Function UpdateInDB(pDA As Common.Classes.DataAccess) As Boolean
            UpdateInDB = False
            Try
                ' MitAufmass picks the target field for the rounded total: IstMenge when it is
                ' set, SollMenge otherwise; the other field stays unchanged.
                If Me.MainWindowViewModel.MitAufmass Then
                    Me.Projek_Position2.IstMenge = Me.GesamtMenge
                Else
                    Me.Projek_Position2.SollMenge = Me.GesamtMenge
                End If
                ' The result comes from Projek_Position2.UpdateInDB with the project database
                ' name; an exception yields False after the message.
                UpdateInDB = Me.Projek_Position2.UpdateInDB(pDA, Me.MainWindowViewModel.ProjekDBName)
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:ProjektPosViewModel.UpdateInDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

            End Try
        End Function

        Private Sub OnPropertyChanged(pstrPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End Sub

#End Region

    End Class
End Namespace
