' View model that holds the project-position view source and raises PropertyChanged only when a
' different instance is assigned. The constructor stores the parent view model in the base class's
' MasterVM. It has no commands of its own.
Imports ProjektAssistent.Classes

Imports ProjektAssistent.DAO
Imports ProjektAssistent.Messages
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports ProjektAssistent.Common.Controls.Toolbar
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports ProjektAssistent.Common.Classes
Imports ProjektAssistent.DropDowns

Namespace ViewModels
Class ProjektPositionCollectionViewModel
    Inherits Supports.ViewModelBase

#Region "Properties"

    Private _tmpPrjPosViewSource As PABaseLib.clsPrjPosViewSource

    Public Property ViewSource As PABaseLib.clsPrjPosViewSource
        Get
            Return Me._tmpPrjPosViewSource
        End Get
        Set(value As PABaseLib.clsPrjPosViewSource)
            ' A reference check, so assigning the same view source again raises no
            ' PropertyChanged.
            If Me._tmpPrjPosViewSource Is value Then Exit Property

            Me._tmpPrjPosViewSource = value
            RaisePropertyChanged("ViewSource")


        End Set
    End Property

#End Region

    Public Sub New(ByVal pMasterVM As ViewModelBase)
        MyBase.New()

        MyBase.MasterVM = pMasterVM

    End Sub


End Class

End Namespace
