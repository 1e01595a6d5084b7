' Backs a login dialog in which the user picks a company and enters a password. The password is
' encrypted as soon as it is set, and the matching user is found by comparing that encrypted value
' against the user list. When the command runs, AnmeldePruefung checks company, user and
' permission in that order and returns one enum outcome. Cmd_PasswordEntered turns that outcome
' into a warning, and sets DialogResult to True on success or to False once the allowed
' wrong-password attempts are used up. The constructor loads the lists, preselects a company and
' starts the attempt counter.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Cryptography
Imports Common.VB.Data.Entities
Imports Classes.DataClasses
Imports GalaSoft.MvvmLight

Namespace Classes.ViewModels

    Public Class PasswortEingabeViewModel
        Inherits ViewModelBase

#Region "Fields"

        ''' <summary>
        ''' Number of wrong passwords allowed; the constructor copies it into VersuchsZaehler, and
        ''' each wrong password counts it down.
        ''' </summary>
        Private Const MAX_ANZ_VERSUCHE = 2

        ''' <summary>
        ''' Pairs of user number (PID) and company RecordNr; a user may log in only to a company
        ''' listed with their number here.
        ''' </summary>
        Private _BenutzerFirmenListe As List(Of cdPID_Firma)
        ''' <summary>
        ''' Stays Nothing while the dialog should remain open; it is assigned only when an outcome
        ''' is final.
        ''' </summary>
        Private _DialogResult As Boolean?
        Private _Firma As VelvelorFirma
        Private _Passwort As String
        Private _WDBenutzerListe As ObservableCollection(Of VelvelorPasswd)
        Private _WDFirmenListe As ObservableCollection(Of VelvelorFirma)
        Private _PasswordEnteredCommand As New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Cmd_PasswordEntered, False)
        Private _VersuchsZaehler As Integer
#End Region

#Region "Properties"

        Public ReadOnly Property Benutzer As VelvelorPasswd
            Get
                ' The stored Passwd values must be in the same encrypted form that the Passwort
                ' setter produces. If several users share a password, the first one in the list
                ' wins.
                Return WDBenutzerListe.FirstOrDefault(Function(b) b.Passwd = Passwort)
            End Get
        End Property
        Public Property DialogResult As Boolean?
            Get
                Return _DialogResult
            End Get
            Set(value As Boolean?)
                _DialogResult = value
                RaisePropertyChanged("DialogResult")
            End Set
        End Property
        Public Property Firma As VelvelorFirma
            Get
                Return _Firma
            End Get
            Set(value As VelvelorFirma)
                _Firma = value
                RaisePropertyChanged("Firma")
            End Set
        End Property

        Public Property Passwort As String
            Get
                Return _Passwort
            End Get
            Set(value As String)
                ' The plain text is not kept, so reading Passwort returns the encrypted value.
                ' Benutzer is notified too because it is derived from Passwort.
                _Passwort = WDPasswdEncryption.EncryptPasswd(value)
                RaisePropertyChanged("Passwort")
                RaisePropertyChanged("Benutzer")
            End Set
        End Property

        Public Property WDBenutzerListe As ObservableCollection(Of VelvelorPasswd)
            Get
                Return _WDBenutzerListe
            End Get
            Set(value As ObservableCollection(Of VelvelorPasswd))
                _WDBenutzerListe = value
                RaisePropertyChanged("WDBenutzerListe")
            End Set
        End Property

        Public Property WDFirmenListe As ObservableCollection(Of VelvelorFirma)
            Get
                Return _WDFirmenListe
            End Get
            Set(value As ObservableCollection(Of VelvelorFirma))
                _WDFirmenListe = value
                RaisePropertyChanged("WDFirmenListe")
            End Set
        End Property
        Public ReadOnly Property PasswordEnteredCommand As GalaSoft.MvvmLight.CommandWpf.RelayCommand
            Get
                Return _PasswordEnteredCommand
            End Get
        End Property
        Public Property VersuchsZaehler As Integer
            Get
                Return _VersuchsZaehler
            End Get
            Set(value As Integer)
                _VersuchsZaehler = value
                RaisePropertyChanged("VersuchsZaehler")
            End Set
        End Property
#End Region

#Region "Methods"

        Public Sub Cmd_PasswordEntered()
            Try
                Dim peErg As EnumAnmeldePruefErg = AnmeldePruefung()

                Dim strMSGBoxText = ""
                Dim bolDialogResult As Boolean? = Nothing

                Select Case peErg
                    Case EnumAnmeldePruefErg.KeineFirma
                        strMSGBoxText = "Bitte wählen Sie eine Firma aus."

                    Case EnumAnmeldePruefErg.FalschesPasswort
                        ' Counts down and is clamped at zero. Starting from 2, the first wrong
                        ' password gives 1 and a retry message; the second gives 0, the final
                        ' message and DialogResult False.
                        VersuchsZaehler = If(VersuchsZaehler > 0, VersuchsZaehler - 1, 0)
                        If VersuchsZaehler > 0 Then
                            strMSGBoxText = "Das Passwort ist nicht korrekt! Versuchen Sie es noch einmal."
                        Else
                            ' The fixed wording "zweiten" matches MAX_ANZ_VERSUCHE = 2 and would
                            ' not change if that constant changed.
                            Dim strErstZweiteVersuch = "zweiten"
                            strMSGBoxText = $"Das Passwort ist zum {strErstZweiteVersuch} Mal nicht korrekt! Sie haben keine Rechte!"
                            bolDialogResult = False
                        End If

                    Case EnumAnmeldePruefErg.FalscheFirma
                        strMSGBoxText = "Ihnen fehlen die Benutzerrechte zur Anmeldung bei der ausgewählten Firma."

                    Case EnumAnmeldePruefErg.OK
                        bolDialogResult = True
                End Select

                ' Only the failure cases set a text, so OK (and Fehler, which no case handles)
                ' show no message box.
                If Not String.IsNullOrEmpty(strMSGBoxText) Then
                    MessageBox.Show(strMSGBoxText, "CodexWordAddIn - Fehleingabe", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If

                ' For KeineFirma, FalscheFirma and a wrong password with attempts left,
                ' DialogResult is untouched and the dialog stays open for another try.
                If Not IsNothing(bolDialogResult) Then
                    Me.DialogResult = bolDialogResult
                End If

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End Sub

        Sub New(plisAlleWDFirmen As List(Of VelvelorFirma), plisAlleWDBenutzer As List(Of VelvelorPasswd), plisAlleBenutzerFirmen As List(Of cdPID_Firma), pintFirmenNr As Integer)
            MyBase.New()

            Try
                Me.WDFirmenListe = New ObservableCollection(Of VelvelorFirma)(plisAlleWDFirmen)
                _BenutzerFirmenListe = plisAlleBenutzerFirmen

                ' The company with the given RecordNr is preselected. If there is none, the first
                ' company is used; an empty list leaves Firma as Nothing, which later gives
                ' KeineFirma.
                Me.Firma = WDFirmenListe.FirstOrDefault(Function(f) f.RecordNr = pintFirmenNr)
                If IsNothing(Me.Firma) And WDFirmenListe.Count > 0 Then Me.Firma = WDFirmenListe(0)

                Me.WDBenutzerListe = New ObservableCollection(Of VelvelorPasswd)(plisAlleWDBenutzer)

                ' An exception before this line leaves the counter at 0, so the first wrong
                ' password already ends the dialog.
                Me.VersuchsZaehler = MAX_ANZ_VERSUCHE

            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' The order of the checks matters: the permission lookup dereferences Firma and Benutzer,
        ''' which the earlier branches have confirmed are not Nothing. Each access to Benutzer
        ''' searches the user list again.
        ''' </summary>
        Private Function AnmeldePruefung() As EnumAnmeldePruefErg
            Dim intResult As EnumAnmeldePruefErg = EnumAnmeldePruefErg.Fehler

            If IsNothing(Me.Firma) Then
                intResult = EnumAnmeldePruefErg.KeineFirma
            ElseIf IsNothing(Me.Benutzer) Then
                intResult = EnumAnmeldePruefErg.FalschesPasswort
            ElseIf IsNothing(_BenutzerFirmenListe.FirstOrDefault(Function(bf) bf.PID = Me.Benutzer.Nummer And bf.RecordNr = Me.Firma.RecordNr)) Then
                intResult = EnumAnmeldePruefErg.FalscheFirma
            Else
                intResult = EnumAnmeldePruefErg.OK
            End If

            Return intResult
        End Function

#End Region

#Region "Auflistungen"
        ''' <summary>
        ''' Fehler is only the initial value in AnmeldePruefung; every branch there overwrites it.
        ''' </summary>
        Private Enum EnumAnmeldePruefErg
            Fehler = 0
            OK = 1
            KeineFirma = 2
            FalschesPasswort = 3
            FalscheFirma = 4
        End Enum

#End Region

    End Class
End Namespace
