' Wraps one Projek_Aufmass for data binding, forwarding its fields and raising PropertyChanged
' only on real changes. Instances live in MainWindowViewModel.Aufmasse. There, AufmassPosViewModel
' finds them by AufmassNr to show their Bezeichnung and to store them before their positions. The
' back reference to MainWindowViewModel supplies the project database name used by InsertToDB.
Imports System.Windows
Imports Common.Classes
Imports System.ComponentModel


Namespace Classes.ViewModels
Public Class AufmassViewModel
    Implements INotifyPropertyChanged

#Region "Declarations"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Projek_Aufmass As Projek_Aufmass
    ''' <summary>
    ''' Shared main view model; InsertToDB reads its ProjekDBName.
    ''' </summary>
    Private _MainWindowViewModel As MainWindowViewModel
#End Region

#Region "Properties"
    Public Property Projek_Aufmass() As Projek_Aufmass
        Set(ByVal value As Projek_Aufmass)
            Me._Projek_Aufmass = value
        End Set
        Get
            Return Me._Projek_Aufmass
        End Get
    End Property

    Public Property AufmassNr As Integer
        Set(ByVal value As Integer)
            If Not value = Me.AufmassNr Then
                Me._Projek_Aufmass.AufmassNr = value
                Me.OnPropertyChanged("AufmassNr")
            End If
        End Set
        Get
            Return Me._Projek_Aufmass.AufmassNr
        End Get
    End Property

    Public Property Bezeichnung As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.Bezeichnung) Then
                Me._Projek_Aufmass.Bezeichnung = value
                Me.OnPropertyChanged("Bezeichnung")
            End If
        End Set
        Get
            Return Me._Projek_Aufmass.Bezeichnung
        End Get
    End Property

    Public ReadOnly Property MainWindowViewModel() As MainWindowViewModel
        Get
            Return Me._MainWindowViewModel
        End Get
    End Property

    Public Property PrjNr As String
        Set(ByVal value As String)
            If Not String.Equals(value, Me.PrjNr) Then
                Me._Projek_Aufmass.PrjNr = value
                Me.OnPropertyChanged("PrjNr")
            End If
        End Set
        Get
            Return Me._Projek_Aufmass.PrjNr
        End Get
    End Property

    Public Property RecordNr As Integer
        Set(ByVal value As Integer)
            If Not value = Me.RecordNr Then
                Me._Projek_Aufmass.RecordNr = value
                ' AufmassPosViewModel treats a RecordNr above zero as meaning this Aufmass is
                ' already stored, and then skips inserting it.
                Me.OnPropertyChanged("RecordNr")
            End If
        End Set
        Get
            Return Me._Projek_Aufmass.RecordNr
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New(ByVal pAufmass As Projek_Aufmass,
                   ByVal pMainWindowViewModel As MainWindowViewModel)
        Try
            Me._Projek_Aufmass = New Projek_Aufmass()
            ' Fills a fresh Projek_Aufmass from the argument via Copy, so the view model does not
            ' hold the caller's instance. Errors are only shown, so the caller still receives an
            ' object, possibly without its main view model reference.
            Me._Projek_Aufmass.Copy(pAufmass)

            Me._MainWindowViewModel = pMainWindowViewModel
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:AufmassViewModel.New()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region "Methods"
    Public Function InsertToDB(ByVal pDA As DataAccess) As Boolean
        ' Called by AufmassPosViewModel.InsertToDB when RecordNr is zero or less. The returned
        ' value decides whether the dependent position gets inserted.
        Return Me.Projek_Aufmass.InsertToDB(pDA, Me.MainWindowViewModel.ProjekDBName)
    End Function

    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
#End Region

End Class
End Namespace
