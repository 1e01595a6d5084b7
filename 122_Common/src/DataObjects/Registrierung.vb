' Holds one device registration with customer, app and device identifiers, two key strings, a
' company number and three editable settings. Setting DeviceName, DisplayGPSMap or Aktiv also sets
' IsChanged to True, which gives callers a dirty flag; the other setters leave it alone.
Namespace DataObjects
Public Class Registrierung

    Private _KundeNr As String
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = value
        End Set
    End Property
    Private _AppCode As String
    Public Property AppCode As String
        Get
            Return _AppCode
        End Get
        Set(value As String)
            _AppCode = value
        End Set
    End Property

    Private _GeräteID As String
    Public Property GeräteID As String
        Get
            Return _GeräteID
        End Get
        Set(value As String)
            _GeräteID = value
        End Set
    End Property
    ''' <summary>
    ''' GeräteID and DeviceID are separate fields; writing one does not update the other.
    ''' </summary>
    Private _DeviceID As String
    Public Property DeviceID As String
        Get
            Return _DeviceID
        End Get
        Set(value As String)
            _DeviceID = value
        End Set
    End Property
    Private _DeviceName As String
    Public Property DeviceName As String
        Get
            Return _DeviceName
        End Get
        Set(value As String)
            _DeviceName = value
            ' Marks the object dirty on every assignment, even with the same name, so filling the
            ' object through this setter while loading flags it as changed; reset IsChanged to
            ' False after populating.
            IsChanged = True
        End Set
    End Property
    Private _RegKeyCode As String
    Public Property RegKeyCode As String
        Get
            Return _RegKeyCode
        End Get
        Set(value As String)
            _RegKeyCode = value
        End Set
    End Property
    ''' <summary>
    ''' Both key strings are stored as given; this class never compares them.
    ''' </summary>
    Private _RegKeyCodeRegister As String
    Public Property RegKeyCodeRegister As String
        Get
            Return _RegKeyCodeRegister
        End Get
        Set(value As String)
            _RegKeyCodeRegister = value
        End Set
    End Property


    ''' <summary>
    ''' The class only ever sets this to True; it returns to False only when a caller assigns False,
    ''' for example after saving.
    ''' </summary>
    Private _IsChanged As Boolean
    Public Property IsChanged As Boolean
        Get
            Return _IsChanged
        End Get
        Set(value As Boolean)
            _IsChanged = value
        End Set
    End Property
    Private _DisplayGPSMap As Boolean
    Public Property DisplayGPSMap As Boolean
        Get
            Return _DisplayGPSMap
        End Get
        Set(value As Boolean)
            _DisplayGPSMap = value
            IsChanged = True
        End Set
    End Property

    Private _Aktiv As Boolean
    Public Property Aktiv As Boolean
        Get
            Return _Aktiv
        End Get
        Set(value As Boolean)
            _Aktiv = value
            IsChanged = True
        End Set
    End Property

    Private _FirmenNr As Integer
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(value As Integer)
            _FirmenNr = value
        End Set
    End Property

End Class
End Namespace
