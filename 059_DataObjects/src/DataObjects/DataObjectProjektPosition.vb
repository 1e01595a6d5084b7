' Bindable row for one project position. The setters of BL, TL, VM, NM, PrjNr, Stunden and Typ
' store their value, then write derived display state (label strings, background brushes, column
' widths and visibilities) straight into the backing fields of plain auto-properties, and announce
' each change through sendPropertyChanged. Auto-properties raise nothing when they are set from
' outside, so the derived values stay consistent only when the source properties are set through
' these setters. Shared helpers search AppSettings.Projekte by project number or by GUID, and
' SortPositionTypName orders positions for display.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media

Namespace DataObjects
    Public Class DataObjectProjektPosition
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' Raised only through sendPropertyChanged; setting any plain auto-property of this class
        ''' raises no notification.
        ''' </summary>
        Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Fields"
        Private _BL As Boolean
        Private _TLVisiblity As System.Windows.Visibility
        Private _NM As Boolean
        Private _PrjNr As String
        Private _Stunden As Single
        Private _TL As Boolean
        Private _Typ As Int32
        Private _VM As Boolean
#End Region

#Region "Properties"

        Public Property BL As Boolean
            Set(value As Boolean)
                Me._BL = value
                ' _BLString is the implicit backing field of the auto-property BLString, so it is
                ' written here and then announced by hand.
                Me._BLString = If(value, "BL", "-")
                Me.sendPropertyChanged("BLString")

                '--- set background color
                If Me._BL Then
                    Me._NameBackgroundColor = My.Settings.ProjektBLColor
                Else
                    If Me._TL Then
                        Me._NameBackgroundColor = My.Settings.ProjektTLColor
                    Else
                        Me._NameBackgroundColor = New SolidColorBrush(Colors.Transparent)
                    End If
                End If
                Me.sendPropertyChanged("NameBackgroundColor")

            End Set
            Get
                Return Me._BL
            End Get
        End Property
        Public Property BLString As String

        ''' <summary>
        ''' Planned begin and end of the position's day and its planned working time in minutes (the day plan fills them).
        ''' </summary>
        Public Property Beginn As DateTime?
        Public Property Ende As DateTime?
        Public Property ArbZeitMin As Integer
        Public Property BZPGUID As String
        Public Property ColBez1 As String
        Public Property ColBez2 As String
        Public Property Datum As DateTime
        Public Property FM_Index As Int64
        Public Property GUID As String
        Public Property Image As String
        Public Property IsBLTLVisible As Boolean
        Public Property BLVisibility As System.Windows.Visibility
        ''' <summary>
        ''' Setting TLVisibility directly raises no notification; only the PrjNr setter announces a
        ''' change of TL visibility.
        ''' </summary>
        Public Property TLVisibility As System.Windows.Visibility
            Get
                Return Me._TLVisiblity
            End Get
            Set(value As System.Windows.Visibility)
                Me._TLVisiblity = value
            End Set
        End Property
        Public Property StdProjektVisibility As System.Windows.Visibility
        Public Property StdEditDisplayVisibility As System.Windows.Visibility
        Public Property MinusStd As String
        Public Property Name As String
        Public Property NM As Boolean
            Set(value As Boolean)
                Me._NM = value
                ' The NM flag uses only its own brush, NMBackgroundColor, and does not affect the
                ' name background.
                Me._NMString = If(value, "NM", "-")
                Me.sendPropertyChanged("NMString")

                '--- set background color
                If Me._NM Then
                    Me._NMBackgroundColor = My.Settings.ProjektVMNMColor
                Else
                    Me._NMBackgroundColor = New SolidColorBrush(Colors.Transparent)
                End If
                Me.sendPropertyChanged("NMBackgroundColor")

            End Set
            Get
                Return Me._NM
            End Get
        End Property
        Public Property NMString As String

        Public Property Nummer As String
        Public Property PrjNr As String
            Set(value As String)
                Me._PrjNr = value
                'set visibility Col_1 and Col_2
                Me._BLVisibility = If(value = "99999999", Visibility.Collapsed, Visibility.Visible)
                Me._TLVisiblity = If(value = "99999999", Visibility.Collapsed, Visibility.Visible)
                Me._StdProjektVisibility = If(value = "99999999", Visibility.Visible, Visibility.Collapsed)
                ' Worked example: PrjNr "12345678" with ProjektColHeader1Visible True gives a
                ' width of 25, and with that setting False gives 0; "99999999" gives 0 whatever
                ' the setting is.
                Me._BLColWidth = If(value = "99999999" Or Not My.Settings.ProjektColHeader1Visible, 0, 25)
                Me._TLColWidth = If(value = "99999999" Or Not My.Settings.ProjektColHeader2Visible, 0, 25)
                ' StdProjekt column width is 80 only for "99999999" and 0 otherwise, while
                ' StdBezeichnungColWidth is reset to 300 on every assignment of PrjNr.
                Me._StdProjektColWidth = If(value = "99999999", 80, 0)
                Me._StdBezeichnungColWidth = 300
                Me.sendPropertyChanged("BLVisibility")
                Me.sendPropertyChanged("TLVisibility")
                Me.sendPropertyChanged("StdProjektVisibility")
                Me.sendPropertyChanged("BLColWidth")
                Me.sendPropertyChanged("TLColWidth")
                Me.sendPropertyChanged("StdProjektColWidth")
                Me.sendPropertyChanged("StdBezeichnungColWidth")
            End Set
            Get
                Return Me._PrjNr
            End Get
        End Property

        Public Property ProjekteStandard As List(Of DataObjectProjektStandard)
        ''' <summary>
        ''' Starts at 0, so a new row selects the first entry of ProjekteStandard.
        ''' </summary>
        Public Property ProjektStandardSelectedIndex As Integer = 0
        Public Property Projektzuordnung As String
        Public Property ProjektzuordnungReparatur As Boolean
        Public Property StdLohnart As List(Of DataObjectLohnart)
        Public Property StdPrjBezeichnung As String
        Public Property StdPrjIndex As Int32
        Public Property Stunden As Single
            Set(value As Single)
                Me._Stunden = value
                ' StundenHHMM and MinusStd are rebuilt on every assignment; for example, -1.5
                ' hours sets MinusStd to "-", while 0 or any positive value sets it to an empty
                ' string.
                Me._StundenHHMM = Common.VB.Classes.DateTimeFunctions.ConvertHoursToHHMMString(Me._Stunden, False)
                Me.sendPropertyChanged("StundenHHMM")
                Me._MinusStd = If(Me._Stunden < 0, "-", String.Empty)
                Me.sendPropertyChanged("MinusStd")
            End Set
            Get
                Return Me._Stunden
            End Get
        End Property
        Public Property StundenHHMM As String
        Public Property TL As Boolean
            Set(value As Boolean)
                Me._TL = value
                Me._TLString = If(value, "TL", "-")
                Me.sendPropertyChanged("TLString")

                '--- set background color
                If Me.BL Then
                    Me._NameBackgroundColor = My.Settings.ProjektBLColor
                Else
                    If Me._TL Then
                        Me._NameBackgroundColor = My.Settings.ProjektTLColor
                    Else
                        Me._NameBackgroundColor = New SolidColorBrush(Colors.Transparent)
                    End If
                End If
                Me.sendPropertyChanged("NameBackgroundColor")

            End Set
            Get
                Return Me._TL
            End Get
        End Property

        Public Property TLString As String

        Public Property Typ As Int32
            Set(value As Int32)
                Me._Typ = value
                ' Only Typ 0 shows the standard edit display; every other value collapses it.
                Me._StdEditDisplayVisibility = If(value = 0, Visibility.Visible, Visibility.Collapsed)
                Me.sendPropertyChanged("StdEditDisplayVisibility")
            End Set
            Get
                Return Me._Typ
            End Get
        End Property

        Public Property VM As Boolean
            Set(value As Boolean)
                Me._VM = value
                Me._VMString = If(value, "VM", "-")
                Me.sendPropertyChanged("VMString")

                '--- set background color
                If Me._VM Then
                    ' VM, like NM, only drives its own brush and label string.
                    Me._VMBackgroundColor = My.Settings.ProjektVMNMColor
                Else
                    Me._VMBackgroundColor = New SolidColorBrush(Colors.Transparent)
                End If
                Me.sendPropertyChanged("VMBackgroundColor")

            End Set
            Get
                Return Me._VM
            End Get
        End Property

        Public Property VMString As String

        ''' <summary>
        ''' These widths and brushes are written by the PrjNr, BL, TL, VM and NM setters; assigning
        ''' them directly bypasses those rules and raises no notification.
        ''' </summary>
        Public Property BLColWidth As Integer
        Public Property TLColWidth As Integer
        Public Property StdProjektColWidth As Integer
        Public Property StdBezeichnungColWidth As Integer
        Public Property NameBackgroundColor As SolidColorBrush
        Public Property VMBackgroundColor As SolidColorBrush
        Public Property NMBackgroundColor As SolidColorBrush
#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns True only if the first project whose PrjNr equals pstrPrjNr has a position whose
        ''' Name equals pstrName, using case-sensitive ordinal comparison; it returns False when no
        ''' project matches.
        ''' </summary>
        Public Shared Function GetMitarbeiterProjektZuordnung(pstrPrjNr As String, pstrName As String) As Boolean

            For Each project As DataObjectProjekt In AppSettings.Projekte
                If String.Equals(project.PrjNr, pstrPrjNr) Then
                    'Wenn es eine passende Projektnummer gibt, hier dann die ProjektPositionen durchgehen
                    For Each projektPosition As DataObjectProjektPosition In project.ItemsSource
                        'wenn es den Namen gibt dann true ansonsten false und Ausstieg aus dem Tun
                        If String.Equals(projektPosition.Name, pstrName) Then
                            Return True
                        End If
                    Next
                    ' Stops after the first project with a matching number, so later projects with
                    ' the same number are not searched.
                    Exit For
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Scans every position of every project in AppSettings.Projekte and returns the PrjNr of
        ''' the first project that holds a position with the given GUID, or Nothing when none does;
        ''' String.Equals treats two Nothing values as equal, so a Nothing argument matches a
        ''' position whose GUID is Nothing.
        ''' </summary>
        Public Shared Function GetPrjNrFromGUID(pstrGUID As String) As String
            '--- return prjnr
            For Each project As DataObjectProjekt In AppSettings.Projekte
                For Each projektPosition As DataObjectProjektPosition In project.ItemsSource
                    If String.Equals(projektPosition.GUID, pstrGUID) Then
                        Return project.PrjNr
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so this is harmless on rows that
        ''' are not bound.
        ''' </summary>
        Friend Overridable Sub sendPropertyChanged(sProp As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))
        End Sub

        ''' <summary>
        ''' Comparison for List.Sort: ascending by Typ, then positions with BL set before those
        ''' without, then ascending by Name using culture-sensitive String.CompareTo.
        ''' </summary>
        Public Shared Function SortPositionTypName(item1 As DataObjects.DataObjectProjektPosition, item2 As DataObjects.DataObjectProjektPosition) As Integer

            '--- sortiert nach Typ und Name
            Dim intRet As Integer = item1.Typ.CompareTo(item2.Typ)
            If intRet = 0 Then
                ' Negating the comparison puts True first: True.CompareTo(False) is 1, and negated
                ' it becomes -1, so item1 with BL set sorts before item2.
                intRet = -item1.BL.CompareTo(item2.BL)
                If intRet = 0 Then
                    ' Reached only when Typ and BL tie; item1.Name must not be Nothing here,
                    ' because CompareTo is called on it.
                    intRet = item1.Name.CompareTo(item2.Name)
                End If
            End If
            Return intRet
        End Function

#End Region

    End Class
End Namespace
