' Wraps an Arbeitsauftrag entity so that the scalar properties read and write straight through to
' it, while Dokument and Rubrik are held only in this view model and never reach the entity.
' Setters write to the wrapped object at once, so anyone else holding the same entity sees the
' change immediately. The class raises no change notification of its own.
Imports Common.VB.Data.Entities
Imports Dokumentenmanagement.API

Namespace ViewModels
    Public Class ArbeitsauftragViewModel

        ''' <summary>
        ''' Assigned only in the constructor. Every pass-through property dereferences it, so a
        ''' Nothing entity fails on the first property access rather than at construction.
        ''' </summary>
        Private ReadOnly _ArbAuf As Arbeitsauftrag
        Private _Dokument As Dokument
        Private _Rubrik As RubrikViewModel

        Public Property AdresseKey As String
            Set(value As String)
                _ArbAuf.AdresseKey = value
            End Set
            Get
                Return _ArbAuf.AdresseKey
            End Get
        End Property

        Public Property ArbAufRubrikGUID As String
            Set(value As String)
                _ArbAuf.ArbAufRubrikGUID = value
            End Set
            Get
                Return _ArbAuf.ArbAufRubrikGUID
            End Get
        End Property

        Public Property ArbeitsauftragGUID As String
            Set(value As String)
                _ArbAuf.ArbeitsauftragGUID = value
            End Set
            Get
                Return _ArbAuf.ArbeitsauftragGUID
            End Get
        End Property

        Public Property AuftragKey As String
            Set(value As String)
                _ArbAuf.AuftragKey = value
            End Set
            Get
                Return _ArbAuf.AuftragKey
            End Get
        End Property

        ''' <summary>
        ''' Kept only in this view model. DokumentGUID is stored on the entity and is not
        ''' synchronised with this object, so a caller has to keep the two consistent.
        ''' </summary>
        Public Property Dokument As Dokument
            Set(value As Dokument)
                _Dokument = value
            End Set
            Get
                Return _Dokument
            End Get
        End Property

        Public Property DokumentGUID As String
            Set(value As String)
                _ArbAuf.DokumentGUID = value
            End Set
            Get
                Return _ArbAuf.DokumentGUID
            End Get
        End Property

        Public Property RecordNr As Integer
            Set(value As Integer)
                _ArbAuf.RecordNr = value
            End Set
            Get
                Return _ArbAuf.RecordNr
            End Get
        End Property

        ''' <summary>
        ''' Like Dokument, held locally and independent of ArbAufRubrikGUID on the entity; setting
        ''' one does not update the other.
        ''' </summary>
        Public Property Rubrik As RubrikViewModel
            Get
                Return _Rubrik
            End Get
            Set(value As RubrikViewModel)
                _Rubrik = value
            End Set
        End Property

        Public Property Datum As Date?
            Set(value As Date?)
                _ArbAuf.Datum = value
            End Set
            Get
                Return _ArbAuf.Datum
            End Get
        End Property

        Public Sub New(pArbAuf As Arbeitsauftrag)

            _ArbAuf = pArbAuf

        End Sub

    End Class
End Namespace
