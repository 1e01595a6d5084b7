' Declares the public parameter-name constants, the events, and the private fields for user
' controls and category tree lists used by the Main window; the window's controls themselves are
' declared by Main.xaml.
#Region "Imports"

Imports MsgReader.Outlook
Imports PresentationLayer

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Primitives
Imports WinArchiv.Exception
Imports WinArchiv.Busines
Imports TaskExecuter
Imports System.Windows.Markup

#End Region ' Imports

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Declarations"

#Region "Constants"

    ''' <summary>
    ''' Public, so other classes can refer to the same key text rather than repeating the literal.
    ''' </summary>
    Public Const ParaKundenNr As String = "KundenNr"
    Public Const ParaPrjNr As String = "PrjNr"
    ' Task_ID_Unique of this program
    Private Const Task_ID_Unique As String = "{f087ccd2-7de6-4272-ab7f-a8d6c497c2e9}"

    ''' <summary>
    ''' Includes the trailing equals sign, so text taken right after this keyword starts at the
    ''' value itself.
    ''' </summary>
    Private Const _InitialCatalog As String = "initial catalog="

#End Region 'Constants

#Region "Events"

    ''' <summary>
    ''' All use plain EventHandler, and Visual Basic lets only this class raise them.
    ''' </summary>
    Public Event EventTelefonatAddNew As EventHandler
    Public Event EventTTelefonatEdit As EventHandler
    Public Event EventTätigkeitBesuchAddNew As EventHandler
    Public Event EventTätigkeitBesuchEdit As EventHandler
    Public Event EventTätigkeitKategorieTatAddNew As EventHandler

#End Region ' Events

#Region "Fields"

    Private _BriefeUserCtrl As DocuInfoUserCtrl
    ''' <summary>
    ''' Nullable, so it holds a third state, Nothing, besides True and False.
    ''' </summary>
    Private _IsFirstProgramInstance As Boolean?
    Private _KategorieDokUserCtrl As DocuInfoUserCtrl
    Private _KategorieTatUserCtrl As KategorieTatUserCtrl
    Private _MailUserCtrl As MailUserCtrl
    Private _OPUserCtrl As OPUserCtrl
    Private _PhotoViewer As PhotoViewer
    Private _SprachnotizenUserCtrl As DocuInfoUserCtrl
    Private _TelefonatUserCtrl As TelefonatUserCtrl
    ''' <summary>
    ''' Reference fields start as Nothing until assigned, so these lists need creating before use.
    ''' </summary>
    Private _TreeViewItemsKategorien As List(Of RadTreeViewItem)
    Private _VerlaufUserCtrl As VerlaufUserCtrl
    Private listTreeViewItemsKategorienHelper As List(Of TreeViewItemsKategorienHelper)

#End Region 'Fields

#Region "Controls"
    ' The controls (WithEvents, tied to the Handles clauses) are declared by Main.xaml.
#End Region ' Controls

#End Region ' Declarations

End Class
