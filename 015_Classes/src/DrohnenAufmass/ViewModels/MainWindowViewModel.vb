' Holds the state of the drone survey window: the file path, customer address, parsed rows, the
' source and target position lists, the project info texts and the copy flags. CommandConfirm runs
' the copy. It checks that both active positions are ZB positions, reads both from the database,
' copies the source data onto the target and saves it, and then KopiereProjektInfo resolves both
' projects and searches for an XML file. CommandClose stores the copy flags under the section the
' window reads on load. Most setters set IsModified instead of raising change notification.
Imports System.IO
Imports System.Windows
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports Common.VB.Enums
Imports Common.VB.Dialogs
Imports Common.VB.Dialogs.Views
Imports Common.VB.Extensions


Namespace DrohnenAufmass.ViewModels
    Partial Public Class MainWindowViewModel

#Region "Felder"
        Private _KopiereArtikeleLeistungen As Boolean
#End Region

#Region "Properties"
        ''' <summary>
        ''' Plain auto-property: an assignment raises no change notification.
        ''' </summary>
        Public Property DateiPfad As String

        Public Property KundenAdresse As String

        ''' <summary>
        ''' Created with the view model, so ImportDroneData can assign its rows without a null
        ''' check.
        ''' </summary>
        Public Property DatenWerteViewModel As DrohnenDatenViewModel = New DrohnenDatenViewModel

        Private _KopiereMaterial As Boolean

        ''' <summary>
        ''' The setter only marks the view model modified, so restoring the flag in Loaded already
        ''' sets IsModified.
        ''' </summary>
        Public Property KopiereMaterial() As Boolean
            Get
                Return _KopiereMaterial
            End Get
            Set(value As Boolean)
                _KopiereMaterial = value
                IsModified = True
            End Set
        End Property

        Private _KopiereLohn As Boolean

        Public Property KopiereLohn() As Boolean
            Get
                Return _KopiereLohn
            End Get
            Set(value As Boolean)
                _KopiereLohn = value
                IsModified = True
            End Set
        End Property

        Private _EigeneProjektPositionen As ProjektPositionenViewModel

        Public Property EigeneProjektPositionen() As ProjektPositionenViewModel
            Get
                Return _EigeneProjektPositionen
            End Get
            Set(ByVal pValue As ProjektPositionenViewModel)
                _EigeneProjektPositionen = pValue
                IsModified = True
            End Set
        End Property

        Private _FremdProjektPositionen As ProjektPositionenViewModel

        Public Property FremdProjektPositionen() As ProjektPositionenViewModel
            Get
                Return _FremdProjektPositionen
            End Get
            Set(ByVal pValue As ProjektPositionenViewModel)
                _FremdProjektPositionen = pValue
                IsModified = True
            End Set
        End Property

        Private _VonNachListen As List(Of VonNachListenKlasse)

        ''' <summary>
        ''' Unlike the neighbouring setters, this one leaves IsModified untouched.
        ''' </summary>
        Public Property VonNachListen() As List(Of VonNachListenKlasse)
            Get
                Return _VonNachListen
            End Get
            Set(ByVal pValue As List(Of VonNachListenKlasse))
                _VonNachListen = pValue
            End Set
        End Property

        Private _EigeneProjektInfo As String

        Public Property EigeneProjektInfo() As String
            Get
                Return _EigeneProjektInfo
            End Get
            Set(ByVal pValue As String)
                _EigeneProjektInfo = pValue
                IsModified = True
            End Set
        End Property

        Private _FremdProjektInfo As String

        Public Property FremdProjektInfo() As String
            Get
                Return _FremdProjektInfo
            End Get
            Set(ByVal pValue As String)
                _FremdProjektInfo = pValue
                IsModified = True
            End Set
        End Property

        Private _XMLDateiPfad As String

        ''' <summary>
        ''' KopiereProjektInfo uses only the directory part of this path, as the root of its file
        ''' search.
        ''' </summary>
        Public Property XMLDateiPfad() As String
            Get
                Return _XMLDateiPfad
            End Get
            Set(ByVal pValue As String)
                _XMLDateiPfad = pValue
            End Set
        End Property
#End Region

#Region "Initialization"
        ''' <summary>
        ''' Stays empty; the window's Loaded handler fills every property afterwards.
        ''' </summary>
        Public Sub New()
        End Sub


#End Region

#Region "Methodes and others"
        ''' <summary>
        ''' IsModified is reset even when validation refused the copy or an error occurred, because
        ''' KopiereArtikelLeistungen reports those itself and does not throw.
        ''' </summary>
        Public Sub CommandConfirm()
            Try
                KopiereArtikelLeistungen()
                IsModified = False
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the three flags under the same section and keys that the window reads in Loaded.
        ''' </summary>
        Public Sub CommandClose()
            Try
                ' Einstellungen Speichern
                AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", "KopiereFremd", KopiereFremd)
                AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", "KopiereLohn", KopiereLohn)
                AppSettings.Instance.BenutzerEinstellungen.WriteSetting("KalkWerteKopieren", "KopiereMaterial", KopiereMaterial)

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Public Sub KopiereArtikelLeistungen()
            Try

                Dim strMeldung As String = String.Empty

                Dim FremdPosViewModel As ProjektPositionenViewModel = FremdProjektPositionen
                Dim EigenePosViewModel As ProjektPositionenViewModel = EigeneProjektPositionen

                ' Ursprung: LV-Position / EK-Preisliste
                If FremdPosViewModel.ComboPosition.Art <> POSITION_LISTE.ZB_POSITION Then
                    strMeldung = "Ursprung, die aktive Position muss eine ZB-Position mit Artikel oder Leistung sein."
                    MessageBox.Show(strMeldung)
                    FremdPosViewModel.ItemSelected(-1)
                    FremdProjektPositionen = FremdPosViewModel
                    Exit Sub
                End If

                ' Ziel: LV-Position / EK-Preisliste
                If EigenePosViewModel.ComboPosition.Art <> POSITION_LISTE.ZB_POSITION Then
                    strMeldung = "Ziel, die aktive Position muss eine ZB-Position mit Artikel oder Leistung sein."
                    MessageBox.Show(strMeldung)
                    EigenePosViewModel.ItemSelected(-1)
                    EigeneProjektPositionen = EigenePosViewModel
                    Exit Sub
                End If

                ' One reader loads both positions by the ID of each list's active position.
                Dim onberterSource As ProjektpositionDataReader = New ProjektpositionDataReader(AppSettings.Instance.DataAccess)
                'Ziel: Projektposition
                Dim objKopiereProjektPosition As IPosition = onberterSource.GetByProjektposition(EigenePosViewModel.ID)
                ' Quelle: Projektposition
                Dim objPosition As IPosition = onberterSource.GetByProjektposition(FremdPosViewModel.ID)

                ' Daten der Quellposition kopieren 
                objKopiereProjektPosition = CopyPropertyData(objPosition, objKopiereProjektPosition)

                ' CopyPropertyData returns the object that is saved here; project info is handled
                ' only after this update succeeded.
                onberterSource.Update(objKopiereProjektPosition)

                ' This call shows its own errors and rethrows them, so the Catch below shows a
                ' failure there a second time.
                KopiereProjektInfo()

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Resolves the source project and then the target one, each through
        ''' DataAccessForOtherFirma and GetProjektByNr, using the info texts as project numbers; the
        ''' first failing step shows a message and ends the method. Only after both succeed does it
        ''' search for the XML file.
        ''' </summary>
        Public Sub KopiereProjektInfo()
            Try

                Dim strError As String = String.Empty
                Dim strMeldung As String

                Dim odaFremdData As DataAccess = DataAccessForOtherFirma(FremdProjektInfo, False, strError)

                If Not String.IsNullOrEmpty(strError) Then
                    strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden" + vbLf
                    MessageBox.Show(strMeldung)
                    Exit Sub
                End If

                'Klasse instanzieren
                Dim objFremdPrj As IVormaske = Classes.Data.GetProjektByNr(odaFremdData, FremdProjektInfo, False, strError)
                If IsNothing(objFremdPrj) Then
                    strMeldung = "Ursprung: ProjektNr konnte nicht gefunden werden" + vbLf
                    MessageBox.Show(strMeldung)
                    Exit Sub
                End If

                Dim odaEigenes As DataAccess = DataAccessForOtherFirma(EigeneProjektInfo, True, strError)

                If Not String.IsNullOrEmpty(strError) Then
                    strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden" + vbLf
                    MessageBox.Show(strMeldung)
                    Exit Sub
                End If

                'Klasse instanzieren
                Dim objEigenesPrj As IVormaske = Classes.Data.GetProjektByNr(odaEigenes, EigeneProjektInfo, False, strError)
                If IsNothing(objEigenesPrj) Then
                    strMeldung = "Ziel: ProjektNr konnte nicht gefunden werden" + vbLf
                    MessageBox.Show(strMeldung)
                    Exit Sub
                End If

                ' The search covers the directory of XMLDateiPfad and all its subdirectories for a
                ' file named after the source project's Entwurfsverfasser: a value X1 gives the
                ' pattern X1.xml. A Nothing or missing directory makes GetFiles throw.
                Dim strPfadReader As String = Path.GetDirectoryName(XMLDateiPfad)
                Dim strDateiName = objFremdPrj.Entwurfsverfasser + ".xml"
                Dim arrDateien As String() = Directory.GetFiles(strPfadReader, strDateiName, SearchOption.AllDirectories)

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                ' Throw without an argument rethrows the same exception with its stack, so the
                ' caller's handler sees it too.
                Throw
            End Try
        End Sub
#End Region

    End Class
End Namespace
