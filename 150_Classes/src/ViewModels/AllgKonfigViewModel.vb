' Holds five settings as bindable properties, each backed by a private field. Every setter
' compares the new value with the stored one and raises change notification only when they differ,
' so assigning the same value again notifies no one. ArbAufAlleFristMonate also drives the
' computed ArbAufAlleFristMonateHinweisVisible flag, which has no field of its own and depends on
' the setter to announce its changes.
Namespace ViewModels
  Public Class AllgKonfigViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

#Region "Private Nested Classes"

#End Region

#Region "Private Properties"
    ''' <summary>
    ''' No range check is applied anywhere, so zero or negative month counts are stored as given.
    ''' </summary>
    Private _ArbAufAlleFristMonate As Integer
    Private _DemoModus As Boolean
    Private _DemoModusAvailable As Boolean
    Private _MitarbeiterAnsicht As Boolean
    Private _SymboleKarteGross As Boolean

#End Region

#Region "Properties"
    Public Property ArbAufAlleFristMonate As Integer
      Get
        Return _ArbAufAlleFristMonate
      End Get
      Set(value As Integer)
        If value <> Me._ArbAufAlleFristMonate Then
          Me._ArbAufAlleFristMonate = value
          Me.OnPropertyChanged(NameOf(Me.ArbAufAlleFristMonate))
          ' The computed flag cannot announce itself, so it is notified here; without this line
          ' bound views would keep a stale visibility after the month count changes.
          Me.OnPropertyChanged(NameOf(Me.ArbAufAlleFristMonateHinweisVisible))
        End If
      End Set
    End Property
    Public ReadOnly Property ArbAufAlleFristMonateHinweisVisible As Boolean
      Get
        ' Strictly greater than 6, recomputed on every read: 6 gives False and 7 gives True.
        Return Me.ArbAufAlleFristMonate > 6
      End Get
    End Property
    Public Property MitarbeiterAnsicht As Boolean
      Get
        Return Me._MitarbeiterAnsicht
      End Get
      Set(value As Boolean)
        If value <> Me._MitarbeiterAnsicht Then
          Me._MitarbeiterAnsicht = value
          Me.OnPropertyChanged(NameOf(Me.MitarbeiterAnsicht))
        End If
      End Set
    End Property
    Public Property SymboleKarteGross As Boolean
      Get
        Return Me._SymboleKarteGross
      End Get
      Set(value As Boolean)
        If value <> Me._SymboleKarteGross Then
          Me._SymboleKarteGross = value
          Me.OnPropertyChanged(NameOf(Me.SymboleKarteGross))
        End If
      End Set
    End Property

    Public Property DemoModus As Boolean
      Get
        Return Me._DemoModus
      End Get
      Set(value As Boolean)
        If value <> Me._DemoModus Then
          Me._DemoModus = value
          Me.OnPropertyChanged(NameOf(Me.DemoModus))
        End If
      End Set
    End Property

    ''' <summary>
    ''' The DemoModus setter does not consult this flag, so the two can be set independently here.
    ''' </summary>
    Public Property DemoModusAvailable As Boolean
      Get
        Return Me._DemoModusAvailable
      End Get
      Set(value As Boolean)
        If value <> Me._DemoModusAvailable Then
          Me._DemoModusAvailable = value
          Me.OnPropertyChanged(NameOf(Me.DemoModusAvailable))
        End If
      End Set
    End Property

#End Region

#Region "Private Methods"

#End Region

#Region "Command Methods"

#End Region

#Region "Public Methods"

#End Region

#Region "Constructor"


#End Region

  End Class
End Namespace
