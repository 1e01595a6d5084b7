' Wraps one Projek_AufmassPosition for data binding. Most properties are forwarded to that record,
' and PropertyChanged is raised only when a value really changes. Each instance hangs off a
' ProjektPosViewModel and reaches the shared MainWindowViewModel through it. From there it reads
' the rounding precision, the Aufmass list used to resolve its description, and the project
' database name. InsertToDB stores the owning Aufmass in the database first if needed, then the
' position; DeleteFromDB removes a stored position.
Imports System.Windows
Imports Common.Classes
Imports System.ComponentModel

Namespace Classes.ViewModels
Public Class AufmassPosViewModel
    Implements INotifyPropertyChanged

#Region "Declarations"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Projek_AufmassPosition As Projek_AufmassPosition
    ''' <summary>
    ''' The quantity is kept only in the view model. It is never written into the wrapped
    ''' Projek_AufmassPosition.
    ''' </summary>
    Private _Menge As Double
    ''' <summary>
    ''' Back reference that leads to MainWindowViewModel. Menge, AufmassBezeichnung and both
    ''' database methods depend on it being set.
    ''' </summary>
    Private _ProjektPosViewModel As ProjektPosViewModel
#End Region

#Region "Properties"
    Public Property Projek_AufmassPosition() As Projek_AufmassPosition
        Set(ByVal value As Projek_AufmassPosition)
            Me._Projek_AufmassPosition = value
        End Set
        Get
            Return Me._Projek_AufmassPosition
        End Get
    End Property

    Public ReadOnly Property AufmassBezeichnung() As String
        Get
            Dim strReturn As String = ""
            Try
                ' Looks up the first Aufmass with the same number in the shared list. If none
                ' matches, the result stays the empty string, and any error is shown in a message
                ' box instead of being thrown.
                Dim avm As AufmassViewModel = (From el As AufmassViewModel In Me.ProjektPosViewModel.MainWindowViewModel.Aufmasse
                                              Where el.AufmassNr = Me.AufmassNr).FirstOrDefault()
                If Not IsNothing(avm) Then
                    strReturn = avm.Bezeichnung
                End If
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:AufmassPosViewModel.AufmassBezeichnung()",
                                "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            Return strReturn
        End Get
    End Property

    Public Property AufmassNr As Integer
        Set(ByVal value As Integer)
            If Not value = Me.AufmassNr Then
                Me._Projek_AufmassPosition.AufmassNr = value
                Me.OnPropertyChanged("AufmassNr")
                ' AufmassBezeichnung is derived from AufmassNr, so bound views are told to refresh
                ' it as well.
                Me.OnPropertyChanged("AufmassBezeichnung")
            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.AufmassNr
        End Get
    End Property

    Public Property Benutzer As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.Benutzer) Then
                Me._Projek_AufmassPosition.Benutzer = value
                Me.OnPropertyChanged("Benutzer")
            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.Benutzer
        End Get
    End Property

    Public Property Berechnung As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.Berechnung) Then
                Me._Projek_AufmassPosition.Berechnung = value.Trim()
                Me.OnPropertyChanged("Berechnung")
            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.Berechnung
        End Get
    End Property

    Public Property Bezeichnung As String
        Set(ByVal value As String)
            ' The VB = operator treats Nothing and the empty string as equal, so switching between
            ' them raises no event, unlike the String.Equals checks in the other setters.
            If Not value = Me.Bezeichnung Then
                Me._Projek_AufmassPosition.Bezeichnung = value
                Me.OnPropertyChanged("Bezeichnung")
            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.Bezeichnung
        End Get
    End Property

    Public ReadOnly Property IstNeu As Boolean
        Get
            ' A RecordNr of zero or less marks a position that is not yet stored in the database.
            ' For that reason, the RecordNr setter also raises IstNeu.
            Return Me.RecordNr <= 0
        End Get
    End Property

    Public Property Menge As Double
        Set(ByVal value As Double)
            If value <> Me._Menge Then
                ' Rounds to the main view model's Nachkommastellen with halves going away from
                ' zero. For example, with 0 decimals 2.5 becomes 3 and -2.5 becomes -3.
                Me._Menge = Math.Round(value, Me.ProjektPosViewModel.MainWindowViewModel.Nachkommastellen, MidpointRounding.AwayFromZero)
                Me.OnPropertyChanged("Menge")
            End If
        End Set
        Get
            Return Me._Menge
        End Get
    End Property

    Public ReadOnly Property ProjektPosViewModel() As ProjektPosViewModel
        Get
            Return Me._ProjektPosViewModel
        End Get
    End Property

    Public Property RecordNr As Integer
        Set(ByVal value As Integer)
            If Not value = Me.RecordNr Then
                Me._Projek_AufmassPosition.RecordNr = value
                Me.OnPropertyChanged("RecordNr")
                Me.OnPropertyChanged("IstNeu")

            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.RecordNr
        End Get
    End Property

    Public Property Zeile As Integer
        Set(ByVal value As Integer)
            If Not value = Me.Zeile Then
                Me._Projek_AufmassPosition.Zeile = value
                Me.OnPropertyChanged("Zeile")
            End If
        End Set
        Get
            Return Me._Projek_AufmassPosition.Zeile
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New(ByVal pAufmassPos As Projek_AufmassPosition,
                   ByVal pProjektPosViewModel As ProjektPosViewModel,
                   ByVal pdblMenge As Double)
        Try
            Me._Projek_AufmassPosition = New Projek_AufmassPosition()
            ' The view model keeps its own Projek_AufmassPosition, filled from the argument via
            ' Copy, rather than holding the passed instance.
            Me._Projek_AufmassPosition.Copy(pAufmassPos)

            ' This must come before Menge is set, because the Menge setter reads Nachkommastellen
            ' through this reference. A quantity of 0 skips the setter's body, since _Menge
            ' already starts at 0.
            Me._ProjektPosViewModel = pProjektPosViewModel
            Me.Menge = pdblMenge

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:AufmassPosViewModel.New()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region "Methods"
    Public Function DeleteFromDB(ByVal pDA As DataAccess) As Boolean
        ' There is no error handling here, so exceptions reach the caller.
        Return Me.Projek_AufmassPosition.DeleteFromDB(pDA, Me.ProjektPosViewModel.MainWindowViewModel.ProjekDBName)
    End Function

    Public Function InsertToDB(ByVal pDA As DataAccess) As Boolean
        Dim bolReturn As Boolean = False
        Try
            Dim avm As AufmassViewModel = (From el As AufmassViewModel In Me.ProjektPosViewModel.MainWindowViewModel.Aufmasse
                                                Where el.AufmassNr = Me.AufmassNr).FirstOrDefault()
            ' The position is inserted only once its Aufmass is in the database. A RecordNr above
            ' zero means the Aufmass is already stored; otherwise it is inserted first, and the
            ' position is skipped if that fails. If no Aufmass carries this number, avm is
            ' Nothing, the resulting exception is shown, and False is returned.
            If avm.RecordNr > 0 OrElse avm.InsertToDB(pDA) Then
                bolReturn = Me.Projek_AufmassPosition.InsertToDB(pDA, Me.ProjektPosViewModel.MainWindowViewModel.ProjekDBName)
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:AufmassPosViewModel.InsertToDB()",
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
