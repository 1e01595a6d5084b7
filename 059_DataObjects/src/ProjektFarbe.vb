Option Explicit On

''' <summary>
''' Plain holder without validation or change notification, so bindings do not pick up later
''' property changes.
''' </summary>
Public Class ProjektFarbe
    Private _StdPrjIndex As Integer           ' Projektart
    Private _Bezeichnung As String           ' Volle Bezeichnung der Projektart
    Private _KurzBezeichnung As String       ' Kurze Bezeichnung der Projektart
    ''' <summary>
    ''' The brush is kept by reference, so everything using this record shares one brush object; it
    ''' stays Nothing until set.
    ''' </summary>
    Private _PrjColor As System.Windows.Media.SolidColorBrush    ' Farbe der Projektart
    Private _Tage As Integer              ' Anzahl der Tage, die der Projektart zugewiesen wurde

    ''' <summary>
    ''' Public Property Get StdPrjIndex
    ''' </summary>
    ''' <returns>Projekt Standardtyp<br>var_out</br></returns>
    Public Property StdPrjIndex() As Integer
        Get
            StdPrjIndex = _StdPrjIndex
        End Get
        Set(value As Integer)
            ' Nothing checks range or uniqueness; the index is 0 until set.
            _StdPrjIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Public Property Get Bezeichnung
    ''' </summary>
    ''' <returns>Lange Projektbezeichnung<br>var_out</br></returns>
    Public Property Bezeichnung() As String
        Get
            Bezeichnung = _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = value
        End Set
    End Property

    ''' <summary>
    ''' Public Property Get KurzBezeichnung
    ''' </summary>
    ''' <returns>Kurzbezeichnung/Namenskürzel<br>var_out</br></returns>
    Public Property KurzBezeichnung() As String
        Get
            KurzBezeichnung = _KurzBezeichnung
        End Get
        Set(value As String)
            _KurzBezeichnung = value
        End Set
    End Property

    ''' <summary>
    ''' Public Property Get PrjColor
    ''' </summary>
    ''' <returns>Projekt Farbe<br>var_out</br></returns>
    Public Property PrjColor() As System.Windows.Media.SolidColorBrush
        Get
            PrjColor = _PrjColor
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            ' No copy or Freeze is made here, so later changes to the brush's Color also show
            ' wherever it is used.
            _PrjColor = value
        End Set
    End Property


    ''' <summary>
    ''' Public Property Tage
    ''' </summary>
    ''' <returns>Anzahl der Tage, die der Projektart zugewiesen wurden<br>var_out</br></returns>
    Public Property Tage() As Integer
        Get
            Tage = _Tage
        End Get
        Set(value As Integer)
            ' Any Integer is accepted, including zero or negative counts.
            _Tage = value
        End Set
    End Property

End Class
