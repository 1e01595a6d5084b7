' Holds the supplier catalogue filter of the search: the list of catalogue names, the chosen
' catalogue and whether a choice is allowed at all. LoadItems fills the list from the supplier
' address repository. LoadSettings restores the saved choice, and SaveSettings writes it back
' under the derived storage key. LoadSettings accepts a stored name only if it is already in
' Kataloge and KatalogAuswahlErlaubt is True, so LoadItems must run and the flag must be set
' before it.
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports System.Collections.ObjectModel
Imports SuchMasken.Classes
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels
    ''' <summary>
    ''' Steuert die einstellungsbezogenen Werte, welche nicht mit der FindList in direktem Zusammenhang stehen
    ''' </summary>
    Public Class ArtikelLeistungsSucheExtraSettingsViewModel
        Inherits PropertyChangedBase


#Region "Definitionen"

#End Region


#Region "Klassenvariablen"

#End Region


#Region "Properties"

        Public ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property
        Private _DA As DataAccess

        ''' <summary>
        ''' Legt fest, ob die Suche auf einen bzw. mehrere Kataloge eingeschränkt werden darf
        ''' </summary>
        ''' <remarks>Nur möglich, wenn Artikelrecherche akitv!</remarks>
        Public Property KatalogAuswahlErlaubt() As Boolean
            Get
                Return _KatalogAuswahlErlaubt
            End Get
            Set(ByVal value As Boolean)
                If value <> _KatalogAuswahlErlaubt Then
                    _KatalogAuswahlErlaubt = value
                    ' Turning the permission off resets the selection to the empty string, the
                    ' same value LoadItems places first in the list.
                    If Not _KatalogAuswahlErlaubt Then SelectedKatalog = String.Empty
                    OnPropertyChanged(KatalogAuswahlErlaubtPropertyName)
                End If
            End Set
        End Property
        Public Const KatalogAuswahlErlaubtPropertyName As String = "KatalogAuswahlErlaubt"
        Private _KatalogAuswahlErlaubt As Boolean

        ''' <summary>
        ''' Liefert oder legt fest, welchem Katalog der Artikel innerhalb der Suche angehören soll
        ''' </summary>
        ''' <remarks>Nur möglich, wenn Artikelrecherche akitv!</remarks>
        Public ReadOnly Property Kataloge As ObservableCollection(Of String)
            Get
                Return _Kataloge
            End Get
        End Property
        ''' <summary>
        ''' The collection is created once and only cleared and refilled, so bindings keep pointing
        ''' at the same instance.
        ''' </summary>
        Private _Kataloge As New ObservableCollection(Of String)


        Public Const SelectedKatalogPropertyName As String = "SelectedKatalog"
        ''' <summary>
        ''' Der ausgewählte Katalog, dessen Artikel gesucht werden sollen
        ''' </summary>
        Public Property SelectedKatalog As String
            Get
                Return _SelectedKatalog
            End Get
            Set(value As String)
                ' Nothing is stored as "", so the getter never returns Nothing. Setting Nothing
                ' while the value is already "" raises no notification.
                Dim strValue As String = If(IsNothing(value), "", value)
                If Not String.Equals(strValue, _SelectedKatalog) Then
                    _SelectedKatalog = strValue
                    OnPropertyChanged(SelectedKatalogPropertyName)
                End If
            End Set
        End Property
        Private _SelectedKatalog As String = ""

        Public ReadOnly Property Settings As ISettings
            Get
                Return _Settings
            End Get
        End Property
        Private _Settings As ISettings

        Public ReadOnly Property StorageKey As String
            Get
                Return _StorageKey
            End Get
        End Property
        Private _StorageKey As String

#End Region


#Region "Methods"

        ''' <summary>
        ''' Lädt die Listenwerte
        ''' </summary>
        Public Sub LoadItems()
            Try
                ' A repository error reported through strLastErrMsg is logged, and the method
                ' exits before Clear, leaving the previous list unchanged. Exceptions are logged
                ' as well and never shown.
                Dim objRepo As AdresseRepository = New AdresseRepository(DA, EnumAdressgruppe.Lieferant)
                Dim strLastErrMsg As String = String.Empty
                Dim lstKataloge As List(Of String) = objRepo.GetLieferantenKataloge(strLastErrMsg)
                If Not String.IsNullOrEmpty(strLastErrMsg) Then
                    Logger.WriteEntry("Fehler beim Laden der Kataloge" + vbCrLf + vbCrLf + strLastErrMsg, TraceEventType.Error, "")
                    Exit Sub
                End If

                Kataloge.Clear()
                ' The empty entry always comes first, followed by the repository names in returned
                ' order. For example, a result of "A" and "B" gives the list "", "A", "B".
                Kataloge.Add(String.Empty)
                lstKataloge.ForEach(Sub(strKatalog)
                                        Kataloge.Add(strKatalog)
                                    End Sub)

            Catch ex As Exception
                Logger.WriteEntry("Fehler beim Laden der Kataloge" + vbCrLf + vbCrLf + ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Sub

        ''' <summary>
        ''' Lädt die Administrationswerte
        ''' </summary>
        Public Sub LoadSettings()
            Dim varItem As Object = Nothing

            varItem = Settings.ReadSetting(StorageKey, SelectedKatalogPropertyName, GetType(String))
            ' A stored value is applied only when it exists, the permission is on and the current
            ' list contains it; otherwise SelectedKatalog keeps its value. For example, a stored
            ' "B" is ignored if the list holds only "" and "A".
            If Not IsNothing(varItem) AndAlso KatalogAuswahlErlaubt = True And Kataloge.Contains(CStr(varItem)) Then SelectedKatalog = CStr(varItem)
        End Sub


        ''' <summary>
        ''' Speichert die Administrationswerte
        ''' </summary>
        Public Sub SaveSettings()
            ' Complete is called only after WriteSetting returns. If the write throws, the scope
            ' is disposed without completion.
            Using objTrans As Common.VB.Classes.Transactions.ITransactionScope = Common.VB.Classes.Transactions.TransactionScopeFactory.CreateScope()
                Settings.WriteSetting(StorageKey, SelectedKatalogPropertyName, SelectedKatalog)
                objTrans.Complete()
            End Using
        End Sub

#End Region


#Region "Constructor"

        ''' <summary>
        ''' Neue Instanz anlegen
        ''' </summary>
        Public Sub New(pDA As DataAccess, pSettings As ISettings, pstrStorageKey As String)
            _DA = pDA
            _Settings = pSettings
            ' An empty or Nothing key stays String.Empty. Otherwise "Suche" becomes
            ' "Suche_ArtikelLeistungsSucheExtraSettings", which is the key used for reading and
            ' writing SelectedKatalog.
            _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, pstrStorageKey & "_ArtikelLeistungsSucheExtraSettings")
        End Sub

#End Region

    End Class
End Namespace
