' View model for the article list. It keeps no list data of its own: each user command is passed
' directly to the shared clsArtikelViewSource in ViewSource. The parent view model passed to the
' constructor is stored in MasterVM. ViewSource must be assigned before any command is called,
' otherwise the With blocks throw a NullReferenceException.
Imports ProjektAssistent.Classes
Imports ProjektAssistent.DAO
Imports ProjektAssistent.Messages
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging

Imports CommonDialogs
Imports DocumentFormat.OpenXml.Bibliography
Imports ProjektAssistent.Common.Classes

Namespace ViewModels
Class ArtikelCollectionViewModel
    Inherits Supports.ViewModelBase

#Region "Private Consts For Settings"

    Private Const SETTING_ROOTALIAS As String = "RootAlias"

#End Region

#Region "Properties"

    Private _tmpArtikelViewSource As PABaseLib.clsArtikelViewSource

    ''' <summary>
    ''' Alle Artikel (shared)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ViewSource As PABaseLib.clsArtikelViewSource
        Get
            Return Me._tmpArtikelViewSource
        End Get
        Set(value As PABaseLib.clsArtikelViewSource)
            ' Comparing references skips assigning the same instance again, so PropertyChanged is
            ' raised only when the object really changes; assigning Nothing when it is already
            ' Nothing raises nothing.
            If Me._tmpArtikelViewSource Is value Then Exit Property

            Me._tmpArtikelViewSource = value
            RaisePropertyChanged("ViewSource")

        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' MasterVM belongs to the base class and links this view model to its parent.
    ''' </summary>
    Public Sub New(ByVal pMasterVM As ViewModelBase)
        MyBase.New()
        Me.MasterVM = pMasterVM

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The filter text, operator and nullable flag are all passed on as they are; a Nothing flag is
    ''' handed to FilterArtikel unchanged.
    ''' </summary>
    Public Sub UserCmd_Filter(ByVal pstrCurrentFilter As String, ByVal peFilterOperator As FieldFilterOperator, ByVal pblnNurLeistungsArtikel As Boolean?)
        With Me.ViewSource
            Call .FilterArtikel(pstrCurrentFilter, peFilterOperator, pblnNurLeistungsArtikel)
        End With
    End Sub


    Public Sub UserCmd_RemoveArtikel()
        With Me.ViewSource
            Call .RemoveArtikel()
        End With

    End Sub

    Public Sub UserCmd_AddArtikel()

        With Me.ViewSource
            Call .AddArtikel()

        End With
    End Sub


    ''' <summary>
    ''' Erzeugt eine Kopie eines Artikels, welcher unter einer Leistung aufgelistet wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UserCmd_AddArtikelToCopyList()
        With Me.ViewSource
            Call .AddArtikelToCopyList()
        End With
    End Sub


#End Region

End Class
End Namespace
