' Wraps a BemassungsLinie entity as a bindable view model. Most properties pass get and set
' straight through to the wrapped entity. Each setter raises a change notification only when the
' new value differs from the current one. Assigning PinLine runs InitByPinLine, which copies the
' index and coordinates of the line's first two pins into the start and end properties. LaengeKalk
' is computed on each read from Laenge and NeigungsWinkel, so it is re-announced whenever either
' of them changes. IsDeleted is the one value kept in the view model itself rather than in the
' entity.
Namespace ViewModels
Public Class BemassungsLinieViewModel '15.07.2013
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Assigned only in the constructor. Every forwarding property dereferences it, so a Nothing
    ''' entity makes those getters and setters throw a NullReferenceException.
    ''' </summary>
    Private _Model As Classes.Entities.BemassungsLinie

    ' Übrige
    Public Sub New(pModel As Classes.Entities.BemassungsLinie)
        _Model = pModel
    End Sub

    ''' <summary>
    ''' Returns the same wrapped instance. Changes made directly on it raise no notifications here,
    ''' so bound views will not refresh.
    ''' </summary>
    Public ReadOnly Property Model As Classes.Entities.BemassungsLinie
        Get
            Return _Model
        End Get
    End Property

#Region "Change Notification"

    '### 21.05.2013 ###########################################################################
    ' 21.05.2013 Das ViewModell nutzt ein von der Klasse "Common.PropertyChangedBase" erbendes
    '            Interface, um die Properties auf Änderungen zu überwachen und die Views des
    '            ViewModells zu benachrichtigen.

#Region "PropertyNames"
    ' 21.05.2013 Alle von "Common.PropertyChangedBase" erbenden Klassen müssen sich einen
    '            eindeutigen Namen geben. In der Regel verwendet man den Namen der Property.

    Public Const PinLinePropertyName As String = "PinLine"

#End Region

    ''' <summary>
    ''' Holds the pin line most recently assigned through PinLine or passed to InitByPinLine.
    ''' </summary>
    Private _PinLine As Classes.CALVOBEX.PinLine
    Public Property PinLine As Classes.CALVOBEX.PinLine
        Get
            Return _PinLine
        End Get
        Set(value As Classes.CALVOBEX.PinLine)
            ' The setter applies no equality check. Assigning the same pin line again still reruns
            ' InitByPinLine and raises PinLine.
            _PinLine = value
            ' Runs before the PinLine notification, so listeners reacting to PinLine already see
            ' updated start and end values.
            InitByPinLine(value)
            OnPropertyChanged(PinLinePropertyName)
        End Set
    End Property

#End Region

#Region "Model"

    '### 21.05.2013 ###########################################################################
    ' 05.21.2013 Aufruf der entsprechenden Property im Model

#Region "PropertyNames"

    Public Const AuswahlPropertyName As String = "Auswahl"
    Public Const BaustellenNrPropertyName As String = "BaustellenNr"
    Public Const BezeichnungPropertyName As String = "Bezeichnung"
    Public Const EndpunktBreitengradPropertyName As String = "EndpunktBreitengrad"
    Public Const EndpunktIndexPropertyName As String = "EndpunktIndex"
    Public Const EndpunktLaengengradPropertyName As String = "EndpunktLaengengrad"
    Public Const IsDeletedPropertyName As String = "IsDeleted"
    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Const LaengePropertyName As String = "Laenge"
    Public Const LaengeKalkPropertyName As String = "LaengeKalk"
    Public Const NeigungsWinkelPropertyName As String = "NeigungsWinkel"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const StartpunktBreitengradPropertyName As String = "StartpunktBreitengrad"
    Public Const StartpunktIndexPropertyName As String = "StartpunktIndex"
    Public Const StartpunktLaengengradPropertyName As String = "StartpunktLaengengrad"

#End Region

    Public Property Auswahl As Boolean
        Get
            Return _Model.Auswahl
        End Get
        Set(value As Boolean)
            ' Equals works on the boxed values and compares them by value. Setting False while the
            ' value is already False raises no event.
            If Not Equals(value, Me.Auswahl) = True Then
                _Model.Auswahl = value
                OnPropertyChanged(AuswahlPropertyName)
            End If
        End Set
    End Property

    Public Property BaustellenNr As Int32
        Get
            Return _Model.BaustellenNr
        End Get
        Set(value As Int32)
            If Not Equals(value, Me.BaustellenNr) = True Then
                _Model.BaustellenNr = value
                OnPropertyChanged(BaustellenNrPropertyName)
            End If
        End Set
    End Property

    Public Property Bezeichnung As String
        Get
            Return _Model.Bezeichnung
        End Get
        Set(value As String)
            ' String.Equals treats Nothing and "" as different. Switching between them therefore
            ' writes the new value and raises a notification.
            If Not String.Equals(value, Me.Bezeichnung) = True Then
                _Model.Bezeichnung = value
                OnPropertyChanged(BezeichnungPropertyName)
            End If
        End Set
    End Property

    Public Property EndpunktBreitengrad As Double
        Get
            Return _Model.EndpunktBreitengrad
        End Get
        Set(value As Double)
            ' Plain <> comparison on Doubles. Because NaN <> NaN is True, assigning NaN raises a
            ' notification every time.
            If value <> Me.EndpunktBreitengrad Then
                _Model.EndpunktBreitengrad = value
                OnPropertyChanged(EndpunktBreitengradPropertyName)
            End If
        End Set
    End Property

    Public Property EndpunktIndex As Int32
        Get
            Return _Model.EndpunktIndex
        End Get
        Set(value As Int32)
            If Not Equals(value, Me.EndpunktIndex) = True Then
                _Model.EndpunktIndex = value
                OnPropertyChanged(EndpunktIndexPropertyName)
            End If
        End Set
    End Property

    Public Property EndpunktLaengengrad As Double
        Get
            Return _Model.EndpunktLaengengrad
        End Get
        Set(value As Double)
            If value <> Me.EndpunktLaengengrad Then
                _Model.EndpunktLaengengrad = value
                OnPropertyChanged(EndpunktLaengengradPropertyName)
            End If
        End Set
    End Property

    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Shadows hides a base member of the same name. The value lives only in _IsDeleted and is
    ''' never written to _Model.
    ''' </summary>
    Public Shadows Property IsDeleted As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(value As Boolean)
            If Not Equals(value, Me.IsDeleted) = True Then
                _IsDeleted = value
                OnPropertyChanged(IsDeletedPropertyName)
            End If
        End Set
    End Property

    Public Property KundenNr As String
        Get
            Return _Model.KundenNr
        End Get
        Set(value As String)
            If Not String.Equals(value, Me.KundenNr) = True Then
                _Model.KundenNr = value
                OnPropertyChanged(KundenNrPropertyName)
            End If
        End Set
    End Property

    Public Property Laenge As Double
        Get
            Return _Model.Laenge
        End Get
        Set(value As Double)
            If value <> Me.Laenge Then
                _Model.Laenge = value
                OnPropertyChanged(LaengePropertyName)
                ' LaengeKalk is derived from Laenge, so its dependents are told to re-read it as
                ' well.
                OnPropertyChanged(LaengeKalkPropertyName)
            End If
        End Set
    End Property

    Public ReadOnly Property LaengeKalk As Double
        Get
            ' Converts the angle from degrees to radians. For example, 60 degrees gives π/3, and
            ' Cos(π/3) = 0.5, so Laenge 10 yields LaengeKalk 20. At 0 degrees the result equals
            ' Laenge; near 90 degrees the cosine approaches zero and the result grows very large.
            Dim umrechungsWert As Double = Math.PI / 180 * NeigungsWinkel 'PI(180) * NeigungsWinkel
            Return Laenge / Math.Cos(umrechungsWert)
        End Get
    End Property

    Public Property NeigungsWinkel As Double
        Get
            Return _Model.NeigungsWinkel
        End Get
        Set(value As Double)
            If value <> Me.NeigungsWinkel Then
                _Model.NeigungsWinkel = value
                OnPropertyChanged(NeigungsWinkelPropertyName)
                ' The angle also feeds LaengeKalk, so its notification is raised here as well.
                OnPropertyChanged(LaengeKalkPropertyName)
            End If
        End Set
    End Property

    Public Property RecordNr As Integer
        Get
            Return _Model.RecordNr
        End Get
        Set(value As Integer)
            If Not Equals(value, Me.RecordNr) = True Then
                _Model.RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Property StartpunktBreitengrad As Double
        Get
            Return _Model.StartpunktBreitengrad
        End Get
        Set(value As Double)
            If value <> Me.StartpunktBreitengrad Then
                _Model.StartpunktBreitengrad = value
                OnPropertyChanged(StartpunktBreitengradPropertyName)
            End If
        End Set
    End Property

    Public Property StartpunktIndex As Int32
        Get
            Return _Model.StartpunktIndex
        End Get
        Set(value As Int32)
            If Not Equals(value, Me.StartpunktIndex) = True Then
                _Model.StartpunktIndex = value
                OnPropertyChanged(StartpunktIndexPropertyName)
            End If
        End Set
    End Property

    Public Property StartpunktLaengengrad As Double
        Get
            Return _Model.StartpunktLaengengrad
        End Get
        Set(value As Double)
            If value <> Me.StartpunktLaengengrad Then
                _Model.StartpunktLaengengrad = value
                OnPropertyChanged(StartpunktLaengengradPropertyName)
            End If
        End Set
    End Property

#End Region

    ' 21.05.2013 der eigentliche Set/Get Code für die Property ist im _Model gekapselt.
    '            D.h. die eigene Property reicht set/get an das Modell durch. Falls sich der Wert
    '            ändert wird der Observer informiert.

    Public Sub InitByPinLine(pPinLine As Classes.CALVOBEX.PinLine)
        ' Also called directly, not only from the PinLine setter. Unlike that setter, it raises no
        ' PinLine notification itself.
        Try
            ' Stores the field directly instead of going through the property, which avoids
            ' re-entering this method through the setter.
            _PinLine = pPinLine

            ' Clears all six endpoint values first, so a line with fewer than two pins does not
            ' keep stale data. Each reset goes through its setter and raises notifications only
            ' for values that actually change.
            Me.StartpunktIndex = 0
            Me.StartpunktBreitengrad = 0
            Me.StartpunktLaengengrad = 0

            Me.EndpunktIndex = 0
            Me.EndpunktBreitengrad = 0
            Me.EndpunktLaengengrad = 0

            ' When the pin line or its Pins collection is Nothing, all endpoint values stay at
            ' zero.
            If Not IsNothing(pPinLine) AndAlso Not IsNothing(pPinLine.Pins) Then
                If pPinLine.Pins.Count > 0 Then
                    ' Pin 0 becomes the start point. GetPinNumber supplies the index; latitude and
                    ' longitude are read from the pin as a marker.
                    Me.StartpunktIndex = pPinLine.GetPinNumber(0)
                    ' DirectCast throws an InvalidCastException if the pin is not that marker
                    ' type. The Catch below handles it.
                    Me.StartpunktBreitengrad = DirectCast(pPinLine.Pins(0), Calvobex.GoogleMap.Features.Markers.Marker).Lat
                    Me.StartpunktLaengengrad = DirectCast(pPinLine.Pins(0), Calvobex.GoogleMap.Features.Markers.Marker).Lng
                End If
                ' Pin 1 becomes the end point. Pins at index 2 and above are ignored.
                If pPinLine.Pins.Count > 1 Then
                    Me.EndpunktIndex = pPinLine.GetPinNumber(1)
                    Me.EndpunktBreitengrad = DirectCast(pPinLine.Pins(1), Calvobex.GoogleMap.Features.Markers.Marker).Lat
                    Me.EndpunktLaengengrad = DirectCast(pPinLine.Pins(1), Calvobex.GoogleMap.Features.Markers.Marker).Lng
                End If

            End If

        Catch ex As Exception
            ' Any exception is shown through the dialog service with only an OK button and is not
            ' rethrown. Values set before the failure keep their new state.
            DirectCast(Classes.DialogService.Instance, Common.VB.Interfaces.IDialogServiceBase).ShowErr(ex, "", Common.VB.Interfaces.MsgButton.OK)
        End Try

    End Sub


End Class
End Namespace
