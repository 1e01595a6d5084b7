' Holds one record for a bindable list, with names, numbers, two ids, two optional dates, two
' activity flags and a selection state. Every setter first stores its value and then raises
' PropertyChanged through the private NotifyPropertyChanged helper, so a bound view refreshes each
' field as it is edited.
Namespace DataObjects
Public Class Mitarbeiter
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Being private, only this class can raise notifications; because each setter calls it after
    ''' writing the field, handlers that read the property already see the new value.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal pstrInfo As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrInfo))
    End Sub

#Region "Eigenschaften"
    Private _IsSelected As Boolean
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Notifications fire on every assignment, even when the value is unchanged, so
            ' assigning the same selection again still triggers handlers.
            _IsSelected = value
            Call NotifyPropertyChanged("IsSelected")
            ' Selecting or deselecting also announces HasChanges, so listeners bound to that name
            ' re-read it whenever the selection changes.
            Call NotifyPropertyChanged("HasChanges")
        End Set
    End Property
    Private _Name1 As String
    Public Property Name1 As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            _Name1 = value
            NotifyPropertyChanged("Name1")
        End Set
    End Property

    Private _Nummer As String
    Public Property Nummer As String
        Get
            Return _Nummer
        End Get
        Set(value As String)
            _Nummer = value
            Call NotifyPropertyChanged("Nummer")
        End Set
    End Property
    Private _RecordNr As Long
    Public Property RecordNr As Long
        Get
            Return _RecordNr
        End Get
        Set(value As Long)
            _RecordNr = value
            Call NotifyPropertyChanged("RecordNr")
        End Set
    End Property

    Private _ID_Mitarbeiter As Long
    Public Property ID_Mitarbeiter As Long
        Get
            Return _ID_Mitarbeiter
        End Get
        Set(value As Long)
            _ID_Mitarbeiter = value
            Call NotifyPropertyChanged("ID_Mitarbeiter")
        End Set
    End Property

    ''' <summary>
    ''' Both dates are Date?, so a record without an entry or exit date keeps Nothing rather than
    ''' the minimum Date; nothing here checks that the exit date follows the entry date.
    ''' </summary>
    Private _DatumEintritt As Date?
    Public Property DatumEintritt As Date?
        Get
            Return _DatumEintritt
        End Get
        Set(value As Date?)
            _DatumEintritt = value
            Call NotifyPropertyChanged("DatumEintritt")
        End Set
    End Property

    Private _DatumAustritt As Date?
    Public Property DatumAustritt As Date?
        Get
            Return _DatumAustritt
        End Get
        Set(value As Date?)
            _DatumAustritt = value
            Call NotifyPropertyChanged("DatumAustritt")
        End Set
    End Property

    ''' <summary>
    ''' The two activity flags are independent Booleans starting False; setting one does not change
    ''' the other.
    ''' </summary>
    Private _AktivInPlanBZP As Boolean
    Public Property AktivInPlanBZP As Boolean
        Get
            Return _AktivInPlanBZP
        End Get
        Set(value As Boolean)
            _AktivInPlanBZP = value
            Call NotifyPropertyChanged("AktivInPlanBZP")
        End Set
    End Property

    Private _AktivInZeitApp As Boolean
    Public Property AktivInZeitApp As Boolean
        Get
            Return _AktivInZeitApp
        End Get
        Set(value As Boolean)
            _AktivInZeitApp = value
            Call NotifyPropertyChanged("AktivInZeitApp")
        End Set
    End Property

#End Region

End Class
End Namespace
