' Root view model holding the project settings, the list of Aufmass entries and the list of
' project positions. The other view models reach all of these through their back references. Init
' loads both lists from the database for one project and variant, creating an in-memory Aufmass 1
' when the project has none; Clear resets everything. Selection helpers mark positions, and
' imported WinCAD3D measurements go only to selected ones. InsertAufmassPositionenToDB writes new
' measurement positions back, replacing each position's stored ones, and errors throughout are
' shown in message boxes rather than rethrown.
Imports System.Windows
Imports System.ComponentModel
Imports Common.Classes
Imports System.Collections.ObjectModel

Namespace Classes.ViewModels
Public Class MainWindowViewModel
    Implements INotifyPropertyChanged

#Region "Declarations"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Aufmass entries of the project. AufmassPosViewModel looks up descriptions here by AufmassNr
    ''' and inserts any unstored entry it depends on.
    ''' </summary>
    Private _Aufmasse As ObservableCollection(Of AufmassViewModel)
    ''' <summary>
    ''' This is True after Clear. Init sets MitAufmass but leaves this flag unchanged.
    ''' </summary>
    Private _AufmasseAusblenden As Boolean
    Private _Benutzer As String
    Private _MitAufmass As Boolean
    ''' <summary>
    ''' Number of decimal places to which AufmassPosViewModel rounds Menge.
    ''' </summary>
    Private _Nachkommastellen As Integer
    Private _PrjNr As String
    ''' <summary>
    ''' Database name that the child view models pass to their insert and delete calls.
    ''' </summary>
    Private _ProjekDBName As String
    Private _ProjektPositionen As ObservableCollection(Of ProjektPosViewModel)
    ''' <summary>
    ''' Clear sets this to -1. Init stores the requested variant here and loads the positions of
    ''' that variant.
    ''' </summary>
    Private _VariantenNr As Integer

#End Region

#Region "Properties"
    Public ReadOnly Property Aufmasse() As ObservableCollection(Of AufmassViewModel)
        Get
            Return Me._Aufmasse
        End Get
    End Property

    Public Property AufmasseAusblenden As Boolean
        Set(ByVal value As Boolean)
            If Not value = Me.AufmasseAusblenden Then
                Me._AufmasseAusblenden = value
                Me.OnPropertyChanged("AufmasseAusblenden")
            End If
        End Set
        Get
            Return Me._AufmasseAusblenden
        End Get
    End Property

    Public Property Benutzer As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.Benutzer) Then
                Me._Benutzer = value
                Me.OnPropertyChanged("Benutzer")
            End If
        End Set
        Get
            Return Me._Benutzer
        End Get
    End Property

    Public Property MitAufmass As Boolean
        Set(ByVal value As Boolean)
            If Not value = Me.MitAufmass Then
                Me._MitAufmass = value
                Me.OnPropertyChanged("MitAufmass")
            End If
        End Set
        Get
            Return Me._MitAufmass
        End Get
    End Property

    Public Property Nachkommastellen As Integer
        Set(ByVal value As Integer)
            If Not value = Me.Nachkommastellen Then
                Me._Nachkommastellen = value
                Me.OnPropertyChanged("Nachkommastellen")
            End If
        End Set
        Get
            Return Me._Nachkommastellen
        End Get
    End Property

    Public Property PrjNr As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.PrjNr) Then
                Me._PrjNr = value
                Me.OnPropertyChanged("PrjNr")
            End If
        End Set
        Get
            Return Me._PrjNr
        End Get
    End Property

    Public Property ProjekDBName As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.ProjekDBName) Then
                Me._ProjekDBName = value
                Me.OnPropertyChanged("ProjekDBName")
            End If
        End Set
        Get
            Return Me._ProjekDBName
        End Get
    End Property

    Public ReadOnly Property ProjektPositionen() As ObservableCollection(Of ProjektPosViewModel)
        Get
            Return Me._ProjektPositionen
        End Get
    End Property

    Public Property VariantenNr As Integer
        Set(ByVal value As Integer)
            If Not value = Me.VariantenNr Then
                Me._VariantenNr = value
                Me.OnPropertyChanged("VariantenNr")
            End If
        End Set
        Get
            Return Me._VariantenNr
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        ' Both collections must exist before Clear runs, because Clear empties them.
        Me._Aufmasse = New ObservableCollection(Of AufmassViewModel)()
        Me._ProjektPositionen = New ObservableCollection(Of ProjektPosViewModel)()
        Me.Clear()
    End Sub
#End Region

#Region "Methods"
    Public Sub AddAufmasse(ByVal plisAufmasse As List(Of Projek_Aufmass))
        Try
            ' Each entry is wrapped with a reference to this instance. If one fails, the entries
            ' added before it remain in the list.
            For Each actAufmass As Projek_Aufmass In plisAufmasse
                Dim avm As New AufmassViewModel(actAufmass, Me)
                Me.Aufmasse.Add(avm)
            Next
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.AddAufmassPositionen()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub AddProjektPositionen(ByVal plisPositionen As List(Of Projek_Position2))
        Try
            For Each actPosition As Projek_Position2 In plisPositionen
                Dim pvm As New ProjektPosViewModel(actPosition, Me)
                Me.ProjektPositionen.Add(pvm)
            Next
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.AddProjektPositionen()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub AddWinCAD3DAufmasse(ByVal plisWinCAD3DAufmasse As List(Of WinCAD3DAufmass))
        Try
            ' The same measurement list is handed to every selected position; unselected positions
            ' receive nothing.
            For Each posVM As ProjektPosViewModel In Me.ProjektPositionen
                If posVM.IstSelektiert Then
                    posVM.AddWinCAD3DAufmasse(plisWinCAD3DAufmasse)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.AddWinCAD3DAufmasse()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub Clear()
        ' Resets the settings to their starting values and empties both lists. ProjekDBName keeps
        ' its current value.
        Me.AufmasseAusblenden = True
        Me.MitAufmass = False
        Me.Benutzer = ""
        Me.Nachkommastellen = 0
        Me.PrjNr = ""
        Me.VariantenNr = -1

        Me.Aufmasse.Clear()
        Me.ProjektPositionen.Clear()
    End Sub

    Public Sub ProjektPosSelektieren(ByVal bolSelektieren As Boolean)
        Try
            For Each actPosVM As ProjektPosViewModel In Me.ProjektPositionen
                ' Applies the same selection state to every position, for example to select or
                ' deselect all at once.
                actPosVM.IstSelektiert = bolSelektieren
            Next
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.ProjektPosSelektieren()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Function GetMaxAufmassNr() As Integer
        Dim intReturn As Integer = 0
        Try
            ' Returns the largest AufmassNr, or 0 when the list is empty. For example, numbers 1,
            ' 3 and 2 give 3.
            Dim lisNumbers As Integer() = (From el As AufmassViewModel In Me.Aufmasse
                                           Select el.AufmassNr).ToArray()
            If lisNumbers.Count > 0 Then
                intReturn = lisNumbers.Max()
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.GetMaxAufmassNr()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return intReturn
    End Function

    Public Function GetNeueAufmassPositionen() As List(Of Projek_AufmassPosition)
        Dim lisReturn As New List(Of Projek_AufmassPosition)()
        Try
            Dim lisAufmassPositionen1 As New List(Of Projek_AufmassPosition)()
            Dim lisAufmassPositionen2 As List(Of Projek_AufmassPosition)
            For Each actPosVM As ProjektPosViewModel In Me.ProjektPositionen
                ' Collects the wrapped records of unstored entries across all project positions.
                ' These are the same instances the view models read their values from.
                lisAufmassPositionen2 = (From el As AufmassPosViewModel In actPosVM.AufmassPositionen
                                         Where el.IstNeu
                                         Select el.Projek_AufmassPosition).ToList()
                lisAufmassPositionen1.AddRange(lisAufmassPositionen2)
            Next
            ' The result is assigned only after the loop, so an error yields an empty list rather
            ' than a partial one.
            lisReturn = lisAufmassPositionen1
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.GetNeueAufmassPositionen()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return lisReturn
    End Function

    Public Sub Init(ByVal pDA As DataAccess,
                    ByVal pstrPrjNr As String,
                    ByVal pstrBenutzer As String,
                    ByVal pbolMitAufmass As Boolean,
                    ByVal pintNachkommastellen As Integer,
                    ByVal pintVariantenNr As Integer,
                    ByVal pstrProjekDBName As String)
        Try
            ' Settings are stored before any loading because the child view models read them, for
            ' example Nachkommastellen for rounding and ProjekDBName for database calls.
            Me.PrjNr = pstrPrjNr
            Me.Benutzer = pstrBenutzer
            Me.MitAufmass = pbolMitAufmass
            Me.Nachkommastellen = pintNachkommastellen
            Me.VariantenNr = pintVariantenNr
            Me.ProjekDBName = pstrProjekDBName

            '... Aufmass
            Me.Aufmasse.Clear()
            ' Loads the project's Aufmass entries after the list has been emptied, so calling Init
            ' again does not pile up old entries.
            Dim lisAufmasse As List(Of Projek_Aufmass) = Projek_Aufmass.GetAufmasseByPrjNr(pDA, pstrPrjNr, pstrProjekDBName)
            Me.AddAufmasse(lisAufmasse)

            ' A project without any Aufmass gets one numbered 1 named Aufmaß 1, so new positions
            ' have an Aufmass to refer to. It exists only in memory until
            ' AufmassPosViewModel.InsertToDB stores it.
            If Me.Aufmasse.Count <= 0 Then
                Dim actAufmass As Projek_Aufmass = New Projek_Aufmass() With {.AufmassNr = 1,
                                                                               .Bezeichnung = "Aufmaß 1",
                                                                               .PrjNr = pstrPrjNr}
                Dim actAufmassViewModel As AufmassViewModel = New AufmassViewModel(actAufmass, Me)
                Me.Aufmasse.Add(actAufmassViewModel)
            End If

            '... ProjektPositionen
            Me.ProjektPositionen.Clear()
            ' Loads the positions for the project and variant from the given database. Each one is
            ' then wrapped with a reference to this instance.
            Dim lisPositionen As List(Of Projek_Position2) = Projek_Position2.GetPositionenByPrjNr(pDA, pstrPrjNr, True, pintVariantenNr, pstrProjekDBName)
            Me.AddProjektPositionen(lisPositionen)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.Init()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub InsertAufmassPositionenToDB(ByVal pDA As DataAccess)
        Try
            For Each actPosVM As ProjektPosViewModel In Me.ProjektPositionen
                ' Positions whose entries are all stored are left untouched; only a position with
                ' at least one unstored entry is rewritten.
                Dim lisNeueAufmassPos As List(Of AufmassPosViewModel) = (From el As AufmassPosViewModel In actPosVM.AufmassPositionen
                                                                         Where el.RecordNr <= 0).ToList()
                If lisNeueAufmassPos.Count > 0 Then
                    ' Both lists are materialised with ToList, so the split between stored and new
                    ' entries is fixed before any database call runs.
                    Dim lisAlteAusmassPos As List(Of AufmassPosViewModel) = (From el As AufmassPosViewModel In actPosVM.AufmassPositionen
                                                                             Where el.RecordNr > 0).ToList()
                    ' Stored entries are deleted and then the new ones inserted, so the new set
                    ' replaces the old one. For example, a position with stored records 10 and 11
                    ' plus two new entries ends up with only the two new ones in the database. An
                    ' exception ends the whole loop, and positions processed before it stay
                    ' written.
                    For Each AltePos As AufmassPosViewModel In lisAlteAusmassPos
                        AltePos.DeleteFromDB(pDA)
                    Next

                    For Each NeuePos As AufmassPosViewModel In lisNeueAufmassPos
                        NeuePos.InsertToDB(pDA)
                    Next

                    ' The project position itself is updated only after its measurement entries
                    ' have been rewritten.
                    actPosVM.UpdateInDB(pDA)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.InsertAufmassPositionenToDB()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    'Gibt es selektierte ProjektPositionen
    Public Function IstProjektPosSelektiert() As Boolean
        Dim bolReturn As Boolean = False
        Try
            ' FirstOrDefault stops at the first selected position and yields Nothing when there is
            ' none, so an empty list gives False.
            bolReturn = Not IsNothing((From el As ProjektPosViewModel In Me.ProjektPositionen
                                      Where el.IstSelektiert).FirstOrDefault())
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainWindowViewModel.IstProjektPosSelektiert()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bolReturn
    End Function

    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
#End Region

End Class
End Namespace
