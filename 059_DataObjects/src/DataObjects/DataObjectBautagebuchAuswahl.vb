' A bindable selection row for a construction diary entry, which raises change notifications
' through PropertyChangedBase. The file path is either set directly or, when left empty, looked up
' from the document management service by document GUID each time it is read. BautagebuchExistiert
' checks that path on disk. FileName depends on DMSDokumentGUID, so changing the GUID also raises
' notifications for FileName and BautagebuchExistiert.
Imports System.ComponentModel
Imports System.IO
Imports Common.VB.Classes
Imports DMS = Dokumentenmanagement.API

Namespace DataObjects
    Public Class DataObjectBautagebuchAuswahl
        Inherits PropertyChangedBase

        ''' <summary>
        ''' May be Nothing; in that case only a FileName that was set directly is ever returned.
        ''' </summary>
        Private ReadOnly _DokuMan As DMS.IDokumentenmanagement

        Public ReadOnly Property BautagebuchExistiert() As Boolean
            Get
                ' Evaluated on every read, so each check may trigger a service lookup through
                ' FileName; an empty path yields False.
                Return File.Exists(Me.FileName)
            End Get
        End Property

        Private _Bezeichnung As String = ""
        Public Property Bezeichnung() As String
            Get
                Return (_Bezeichnung)
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string, and the event fires only when the value
                ' really changes; the other string setters follow the same rule.
                Dim strWert As String = If(value, "")

                If strWert <> (_Bezeichnung) Then
                    _Bezeichnung = strWert
                    OnPropertyChanged(BezeichnungPropertyName)
                End If
            End Set
        End Property

        Private _Datum As DateTime
        Public Property Datum() As DateTime
            Get
                Return (_Datum)
            End Get
            Set(value As DateTime)
                If value <> (_Datum) Then
                    _Datum = value
                    OnPropertyChanged(DatumPropertyName)
                End If
            End Set
        End Property

        Private _DMSDokumentGUID As String = ""
        Public Property DMSDokumentGUID() As String
            Get
                Return (_DMSDokumentGUID)
            End Get
            Set(value As String)
                Dim strWert As String = If(value, "")
                If strWert <> (_DMSDokumentGUID) Then
                    _DMSDokumentGUID = strWert
                    OnPropertyChanged(DMSDokumentGUIDPropertyName)
                    OnPropertyChanged(FileNamePropertyName)
                    OnPropertyChanged(BautagebuchExistiertPropertyName)
                End If
            End Set
        End Property

        Private _FileName As String = ""
        Public Property FileName() As String
            Get
                ' A path set directly takes precedence. Otherwise the service is asked only when
                ' it exists and a GUID is set, and in every other case the empty string comes
                ' back. The looked-up path is not cached.
                Return (If((String.IsNullOrEmpty(_FileName) And Not IsNothing(_DokuMan) And Not String.IsNullOrEmpty(Me.DMSDokumentGUID)), _DokuMan.GetDokumentDatei(Me.DMSDokumentGUID), _FileName))
            End Get
            Set(value As String)
                Dim strWert As String = If(value, "")
                If strWert <> (_FileName) Then
                    _FileName = strWert
                    OnPropertyChanged(FileNamePropertyName)
                    OnPropertyChanged(BautagebuchExistiertPropertyName)
                End If
            End Set
        End Property

        Private _IsSelected As Boolean = False
        Public Property IsSelected() As Boolean
            Get
                Return (_IsSelected)
            End Get
            Set(value As Boolean)
                If value <> (_IsSelected) Then
                    _IsSelected = value
                    OnPropertyChanged(IsSelectedPropertyName)
                End If
            End Set
        End Property

        Private _Projekt As DataObjectProjekt
        Public Property Projekt() As DataObjectProjekt
            Get
                Return _Projekt
            End Get
            Set(value As DataObjectProjekt)
                ' Unlike the other setters, this one raises the event even when the same object is
                ' assigned again.
                _Projekt = value
                OnPropertyChanged(ProjektPropertyName)
            End Set
        End Property

        Public Sub New(pDokuMan As DMS.IDokumentenmanagement)
            _DokuMan = pDokuMan
        End Sub

#Region "PropertyNames"
        ''' <summary>
        ''' Each constant must match its property name exactly, because bindings compare the event's
        ''' property name against the property they watch.
        ''' </summary>
        Public Const BautagebuchExistiertPropertyName As String = "BautagebuchExistiert"
        Public Const BezeichnungPropertyName As String = "Bezeichnung"
        Public Const DatumPropertyName As String = "Datum"
        Public Const DMSDokumentGUIDPropertyName As String = "DMSDokumentGUID"
        Public Const FileNamePropertyName As String = "FileName"
        Public Const IsSelectedPropertyName As String = "IsSelected"
        Public Const ProjektPropertyName As String = "Projekt"
#End Region


    End Class
End Namespace
