' Holds the data behind a resource-assignment grid and decides which grid rows show their details.
' Each ResourcenZuordnungItem carries a date, its display text, phase texts, an opacity value and
' an employee count. It also holds three ResItem lists, one each for employees, vehicles and
' machines. ResItem is a checkable entry with a label, a number and a parent ID. RowStyleSelector
' picks a style per Telerik grid row and opens the details section only for the first item in the
' grid's item list.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.GridView

''' <summary>
''' A plain property bag with no change notification, so a bound grid shows new values only after it
''' rebinds or refreshes.
''' </summary>
Public Class ResourcenZuordnungItem

    Private _ID As Integer

    Private _Datum As Date

    Private _BZPGUID As String

    Private _DatumDisplay As String

    Private _Bauphase As String

    Private _BauphaseZusatz As String

    ''' <summary>
    ''' Opacity is stored as an Integer, not as the Double that a WPF Opacity property takes, so
    ''' whoever fills and binds it decides the scale.
    ''' </summary>
    Private _Opacity As Integer

    Private _AnzahlMitarbeiter As Integer

    ''' <summary>
    ''' None of the three ResItem lists has an initializer, so each stays Nothing until a caller
    ''' assigns it, and code that loops over them must set them first or check for Nothing.
    ''' </summary>
    Private _ResItemsMitarbeiter As List(Of ResItem)

    Private _ResItemsFahrzeuge As List(Of ResItem)

    Private _ResItemsMaschinen As List(Of ResItem)

#Region "Properties"

    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property

    Public Property Datum() As Date
        Get
            Return Me._Datum
        End Get
        Set(ByVal value As Date)
            Me._Datum = value
        End Set
    End Property

    Public Property BZPGUID() As String
        Get
            Return Me._BZPGUID
        End Get
        Set(ByVal value As String)
            Me._BZPGUID = value
        End Set
    End Property

    Public Property DatumDisplay() As String
        Get
            Return Me._DatumDisplay
        End Get
        Set(ByVal value As String)
            Me._DatumDisplay = value
        End Set
    End Property

    Public Property Bauphase() As String
        Get
            Return Me._Bauphase
        End Get
        Set(ByVal value As String)
            Me._Bauphase = value
        End Set
    End Property

    Public Property BauphaseZusatz() As String
        Get
            Return Me._BauphaseZusatz
        End Get
        Set(ByVal value As String)
            Me._BauphaseZusatz = value
        End Set
    End Property

    Public Property Opacity() As Integer
        Get
            Return Me._Opacity
        End Get
        Set(ByVal value As Integer)
            Me._Opacity = value
        End Set
    End Property


    Public Property AnzahlMitarbeiter() As Integer
        Get
            Return Me._AnzahlMitarbeiter
        End Get
        Set(ByVal value As Integer)
            Me._AnzahlMitarbeiter = value
        End Set
    End Property

    Public Property ResItemsMitarbeiter() As List(Of ResItem)
        Get
            Return Me._ResItemsMitarbeiter
        End Get
        Set(ByVal value As List(Of ResItem))
            Me._ResItemsMitarbeiter = value
        End Set
    End Property

    Public Property ResItemsFahrzeuge() As List(Of ResItem)
        Get
            Return Me._ResItemsFahrzeuge
        End Get
        Set(ByVal value As List(Of ResItem))
            Me._ResItemsFahrzeuge = value
        End Set
    End Property


    Public Property ResItemsMaschinen() As List(Of ResItem)
        Get
            Return Me._ResItemsMaschinen
        End Get
        Set(ByVal value As List(Of ResItem))
            Me._ResItemsMaschinen = value
        End Set
    End Property


#End Region


End Class


''' <summary>
''' One checkable resource entry; IsChecked is a plain field, so changing it from code does not
''' update bound controls.
''' </summary>
Public Class ResItem

    Private _IsChecked As Boolean

    ''' <summary>
    ''' The caller sets IDParent; nothing in this class ties it to any other object.
    ''' </summary>
    Private _IDParent As Integer

    Private _Bezeichnung As String

    Private _Nummer As String

    Private _FMIndex As Long

#Region "Properties"

    Public Property IsChecked() As Boolean
        Get
            Return Me._IsChecked
        End Get
        Set(ByVal value As Boolean)
            Me._IsChecked = value
        End Set
    End Property

    Public Property IDParent() As Integer
        Get
            Return Me._IDParent
        End Get
        Set(ByVal value As Integer)
            Me._IDParent = value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return Me._Bezeichnung
        End Get
        Set(ByVal value As String)
            Me._Bezeichnung = value
        End Set
    End Property

    Public Property Nummer() As String
        Get
            Return Me._Nummer
        End Get
        Set(ByVal value As String)
            Me._Nummer = value
        End Set
    End Property

    Public Property FMIndex() As Long
        Get
            Return Me._FMIndex
        End Get
        Set(ByVal value As Long)
            Me._FMIndex = value
        End Set
    End Property

#End Region


End Class

''' <summary>
''' Chooses a row style for a RadGridView so that only the first row opens its row details.
''' </summary>
Public Class RowStyleSelector
    Inherits StyleSelector

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

        ' DirectCast throws an InvalidCastException if the selector is used where the container is
        ' not a GridViewRow.
        Dim rowItem As GridViewRow = DirectCast(container, GridViewRow)

        ' IndexOf looks up the bound object among the grid's items. Index 0 gets the expanded
        ' style, and every other result, including -1 for an item that is not found, gets the
        ' default style. For items A, B and C, only A opens its details.
        If rowItem.GridViewDataControl.Items.IndexOf(item) = 0 Then
            ' A new Style is built on every call, so no two rows share a style instance.
            Dim ExPandStyle As New Style(GetType(GridViewRow))
            Dim expand As New Setter(GridViewRow.DetailsVisibilityProperty, Visibility.Visible)
            ExPandStyle.Setters.Add(expand)
            Return ExPandStyle
        Else
            ' The empty style sets nothing, so the grid's own details-visibility behaviour applies
            ' to these rows.
            Return New Style(GetType(GridViewRow))
        End If
    End Function
End Class
