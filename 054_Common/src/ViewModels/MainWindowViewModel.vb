' View model for a window that copies calculation values from selected positions of a source
' project (FremdProjektPositionen) to selected positions of a target project
' (EigeneProjektPositionen). CommandConfirm validates the input, copies labour minutes, material
' costs or external costs from the first selected source position onto every selected target,
' records the step in VonNachListen and clears both selections. CommandClose stores the three
' flags as user settings, serializes every recorded step to XML and writes it to XMLDateiPfad. The
' caller must assign VonNachListen and XMLDateiPfad, because neither is initialised here.
Imports Classes

Namespace ViewModels

Public Class MainWindowViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

#Region "Properties"
    ''' <summary>
    ''' These name constants also serve as the keys for the user settings in CommandClose, so
    ''' renaming one changes the stored key.
    ''' </summary>
    Public Const EigeneProjektInfoPropertyName As String = "EigeneProjektInfo"
    Public Property EigeneProjektInfo As String
        Get
            Return _EigeneProjektInfo
        End Get
        Set(ByVal value As String)
            _EigeneProjektInfo = value
            OnPropertyChanged(EigeneProjektInfoPropertyName)
        End Set
    End Property
    Private _EigeneProjektInfo As String

    ''' <summary>
    ''' Raises PropertyChanged, because Loaded fills it after the DataContext is set and the position grid binds to it.
    ''' </summary>
    Public Property EigeneProjektPositionen As ProjektPositionenViewModel
        Get
            Return _EigeneProjektPositionen
        End Get
        Set(ByVal value As ProjektPositionenViewModel)
            _EigeneProjektPositionen = value
            OnPropertyChanged("EigeneProjektPositionen")
        End Set
    End Property
    Private _EigeneProjektPositionen As ProjektPositionenViewModel

    Public Const FremdProjektInfoPropertyName As String = "FremdProjektInfo"
    Public Property FremdProjektInfo As String
        Get
            Return _FremdProjektInfo
        End Get
        Set(ByVal value As String)
            _FremdProjektInfo = value
            OnPropertyChanged(FremdProjektInfoPropertyName)
        End Set
    End Property
    Private _FremdProjektInfo As String

    ''' <summary>
    ''' Raises PropertyChanged, because Loaded fills it after the DataContext is set and the position grid binds to it.
    ''' </summary>
    Public Property FremdProjektPositionen As ProjektPositionenViewModel
        Get
            Return _FremdProjektPositionen
        End Get
        Set(ByVal value As ProjektPositionenViewModel)
            _FremdProjektPositionen = value
            OnPropertyChanged("FremdProjektPositionen")
        End Set
    End Property
    Private _FremdProjektPositionen As ProjektPositionenViewModel

    Public Const KopiereFremdPropertyName As String = "KopiereFremd"
    Public Property KopiereFremd As Boolean
        Get
            Return _KopiereFremd
        End Get
        Set(ByVal value As Boolean)
            _KopiereFremd = value
            OnPropertyChanged(KopiereFremdPropertyName)
        End Set
    End Property
    Private _KopiereFremd As Boolean

    Public Const KopiereLohnPropertyName As String = "KopiereLohn"
    Public Property KopiereLohn As Boolean
        Get
            Return _KopiereLohn
        End Get
        Set(ByVal value As Boolean)
            _KopiereLohn = value
            OnPropertyChanged(KopiereLohnPropertyName)
        End Set
    End Property
    Private _KopiereLohn As Boolean

    Public Const KopiereMaterialPropertyName As String = "KopiereMaterial"
    Public Property KopiereMaterial As Boolean
        Get
            Return _KopiereMaterial
        End Get
        Set(ByVal value As Boolean)
            _KopiereMaterial = value
            OnPropertyChanged(KopiereMaterialPropertyName)
        End Set
    End Property
    Private _KopiereMaterial As Boolean

    ''' <summary>
    ''' Set only by CommandClose and empty until then. It also ends up empty when the XML creation
    ''' failed.
    ''' </summary>
    Private _PosWerteKopierenXMLText As String = ""
    Public ReadOnly Property PosWerteKopierenXMLText As String
        Get
            Return _PosWerteKopierenXMLText
        End Get
    End Property


    ''' <summary>
    ''' Has no initializer, so CommandConfirm fails inside its Catch unless a list has been assigned
    ''' first.
    ''' </summary>
    Public Property VonNachListen As List(Of Classes.VonNachListenKlasse)

    Public Property XMLDateiPfad As String
#End Region

#Region "Methods"
    ''' <summary>
    ''' Performs no action, so unlike CommandClose it neither saves the flags nor writes the XML
    ''' file.
    ''' </summary>
    Public Sub CommandCancel()

    End Sub
    Public Sub CommandClose()
        Try
            'zuerst Einstellungen speichern
            AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", KopiereFremdPropertyName, KopiereFremd)
            AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", KopiereMaterialPropertyName, KopiereMaterial)
            AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", KopiereLohnPropertyName, KopiereLohn)

            'XMLText erstellen und Datei schreiben
            _PosWerteKopierenXMLText = Classes.KalkWerteKopierenXML.CreateXMLText(VonNachListen)

            ' CreateXMLText returns an empty string only on failure, which leaves an existing file
            ' untouched. With no recorded steps it still returns a comment and an empty root, and
            ' that is written.
            If Not String.IsNullOrEmpty(_PosWerteKopierenXMLText) Then
                Dim strZielSender As String = _XMLDateiPfad
                ' An existing read-only file is made writable first so that WriteAllText can
                ' replace its whole content.
                If IO.File.Exists(strZielSender) Then Common.VB.Classes.FileHelper.SetFileAttributeReadOnly(strZielSender, False)
                System.IO.File.WriteAllText(strZielSender, _PosWerteKopierenXMLText, System.Text.Encoding.UTF8)

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub CommandConfirm()
        Try
            Dim strCheckResult As String = ""

            ' Any message aborts the method before any position value is changed.
            strCheckResult = TesteEingaben()
            If Not String.IsNullOrEmpty(strCheckResult) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strCheckResult, "Eingaben geprüft", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None)
                Exit Sub
            End If
            ' Only the first selected source position supplies values. With sources A and B,
            ' targets X, Y and Z, and KopiereLohn set, all three targets receive A's Lohnminuten,
            ' while B is only recorded.
            Dim StammwerteProjektPositionViewModel As ProjektPositionViewModel = FremdProjektPositionen.SelektierteProjektPositionen(0)

            ' The three flags are checked independently, so one confirm can copy any combination
            ' of the value kinds.
            If KopiereLohn Then
                EigeneProjektPositionen.SelektierteProjektPositionen.ForEach(Sub(vmLohn) vmLohn.Model.Lohnminuten = StammwerteProjektPositionViewModel.Model.Lohnminuten)
            End If

            If KopiereMaterial Then
                EigeneProjektPositionen.SelektierteProjektPositionen.ForEach(Sub(vmMaterial) vmMaterial.Model.MaterialKosten = StammwerteProjektPositionViewModel.Model.MaterialKosten)
            End If

            If KopiereFremd Then
                EigeneProjektPositionen.SelektierteProjektPositionen.ForEach(Sub(vmFremd) vmFremd.Model.FremdKosten = StammwerteProjektPositionViewModel.Model.FremdKosten)
            End If

            'jetzt die Selektieten Position(en) in die Tabelle übernehmen

            Dim VonNachListenKlasse As Classes.VonNachListenKlasse = New Classes.VonNachListenKlasse With {.PrjPosNachListe = EigeneProjektPositionen.SelektierteProjektPositionen,
                                                                                                           .PrjPosVonListe = FremdProjektPositionen.SelektierteProjektPositionen,
                                                                                                           .KopiereMaterial = KopiereMaterial,
                                                                                                           .KopiereFremd = KopiereFremd,
                                                                                                           .KopiereLohn = KopiereLohn}

            Me.VonNachListen.Add(VonNachListenKlasse)

            'Selektion löschen
            EigeneProjektPositionen.ClearSelection()
            FremdProjektPositionen.ClearSelection()


        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub


#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns the messages of every failed check, one per line, or an empty string when all checks
    ''' pass. An exception in here is shown and also yields an empty string, which CommandConfirm
    ''' treats as passed.
    ''' </summary>
    Private Function TesteEingaben() As String
        Dim strCheckResult As String = ""

        Try
            Dim strReturn As String = ""
            If FremdProjektPositionen.SelektierteProjektPositionen.Count = 0 Then
                strReturn = strReturn & "Es wurde keine Position im Ursprungsprojekt gewählt." & vbNewLine
            End If

            If EigeneProjektPositionen.SelektierteProjektPositionen.Count = 0 Then
                strReturn = strReturn & "Es wurde(n) keine Position(en) im Zielprojekt gewählt." & vbNewLine
            End If

            ' This fires only when all three copy flags are off.
            If (Not KopiereFremd) And (Not KopiereLohn) And (Not KopiereMaterial) Then
                strReturn = strReturn & "Es wurde keine Angabe gemacht, welche Daten übernommen werden sollen." & vbNewLine
            End If

            strCheckResult = strReturn
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try

        Return strCheckResult

    End Function

#End Region

End Class
End Namespace
