' Gives the application one shared access point for app licence checks and for project
' synchronisation. Each licence property asks AppSettings.AppLicenseChecker through
' AppLizenzPruefen and caches the answer in a nullable field, but only when the check reports
' success. A failed check therefore returns False and is retried on the next access. The
' synchronisation methods create a fresh service from SynchroServiceFactory on each call and
' report problems through a ByRef message that is cleared on entry; an empty message afterwards
' means success.
Imports System.Threading.Tasks
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Shared.Classes

Public Class EvdaVelInterface

    Private Shared _Instance As EvdaVelInterface

    ''' <summary>
    ''' Nothing means not yet determined. A value is stored only after a successful check and is
    ''' then kept for the lifetime of the single instance.
    ''' </summary>
    Private _AlteNeueDokuAppRegistriert As Boolean?
    Private _AlteNeueZeitAppRegistriert As Boolean?
    Private _ZeitAppRegistriert As Boolean?
    Private _CodexAppProRegistriert As Boolean?

    ''' <summary>
    ''' Created on first access through the private constructor; every later access returns the same
    ''' instance and therefore the same cached licence answers.
    ''' </summary>
    Public Shared ReadOnly Property Instance As EvdaVelInterface
        Get
            If IsNothing(_Instance) Then
                _Instance = New EvdaVelInterface()
            End If
            Return _Instance
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob alte neue Doku-App (NUR Fotos ohne PlanDoku) registriert ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property AlteNeueDokuAppRegistriert As Boolean
        Get
            If Not _AlteNeueDokuAppRegistriert.HasValue Then
                Dim lis As New List(Of String) From {
                    "O"
                }
                ' Uses mode AppCodeUsed with the single code "O"; an unsuccessful response leaves
                ' the cache field at Nothing, so the getter returns False.
                Dim response = AppLizenzPruefen(Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode.AppCodeUsed, lis)
                If response.Success Then
                    _AlteNeueDokuAppRegistriert = response.Licensed
                End If
            End If
            If Not _AlteNeueDokuAppRegistriert.HasValue Then Return False
            Return _AlteNeueDokuAppRegistriert
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob alte neue Zeit-App (NUR Zeiterfassung ohne Dokus) registriert ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property AlteNeueZeitAppRegistriert As Boolean
        Get
            If Not _AlteNeueZeitAppRegistriert.HasValue Then
                Dim lis As New List(Of String) From {
                    "T"
                }
                Dim response = AppLizenzPruefen(Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode.AppCodeUsed, lis)
                If response.Success Then
                    _AlteNeueZeitAppRegistriert = response.Licensed
                End If
            End If
            If Not _AlteNeueZeitAppRegistriert.HasValue Then Return False
            Return _AlteNeueZeitAppRegistriert
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob irgendeine Zeit-App (Zeiterfassung mit oder ohne Dokus) registriert ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ZeitAppRegistriert As Boolean
        Get
            If Not _ZeitAppRegistriert.HasValue Then
                Dim lis As New List(Of String) From {
                    "T", "Z"
                }
                ' Unlike the two properties above, this one passes mode Any with both codes "T"
                ' and "Z" in a single check.
                Dim response = AppLizenzPruefen(Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode.Any, lis)
                If response.Success Then
                    _ZeitAppRegistriert = response.Licensed
                End If
            End If
            If Not _ZeitAppRegistriert.HasValue Then Return False
            Return _ZeitAppRegistriert
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob irgendeine legacy App registriert ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property AlteAppsRegistriert As Boolean
        Get
            ' Needs no remote check and is not cached: the answer depends only on whether
            ' AppSettings.RegKeyCode is non-empty.
            Return Not String.IsNullOrEmpty(AppSettings.RegKeyCode)
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob die App Pro registriert ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property CodexAppProRegistriert As Boolean
        Get
            If Not _CodexAppProRegistriert.HasValue Then
                ' No code list is passed, so plisAppCodes reaches the checker as Nothing.
                Dim response = AppLizenzPruefen(Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode.AppLicensed)
                If response.Success Then
                    _CodexAppProRegistriert = response.Licensed
                End If
            End If
            If Not _CodexAppProRegistriert.HasValue Then Return False
            Return _CodexAppProRegistriert
        End Get
    End Property

    Private Sub New()

    End Sub

    Private Function AppLizenzPruefen(penuMode As Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode, Optional plisAppCodes As List(Of String) = Nothing) As Calvario.AppLicenseCheck.Contract.AppLicenseCheckResult
        ' Task.Run starts the async check on a pool thread, and GetResult blocks the caller until
        ' it finishes. An exception from the check is rethrown here and reaches the caller of the
        ' property getter.
        Dim result As Calvario.AppLicenseCheck.Contract.AppLicenseCheckResult = Task.Run(Function() AppSettings.AppLicenseChecker.CheckAppLicenseAsync(penuMode, plisAppCodes)).GetAwaiter().GetResult()
        Return result
    End Function

    Public Sub ProjektSynchroAktivieren(pstrPrjNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim synchroService As ISynchroService = SynchroServiceFactory.Create()
            Dim bolIstAktiv As Boolean = synchroService.GetIstProjektSynchroAktiv(AppSettings.FirmenNr, pstrPrjNr, pbolReparatur, prefstrErrMsg)
            ' Stops when the status query reported an error, so activation is never attempted on
            ' an unknown status.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

            ' Activation runs only for a project that is not yet active; an already active project
            ' is left as it is.
            If Not bolIstAktiv Then
                synchroService.ProjektSynchroAktivieren(AppSettings.FirmenNr, pstrPrjNr, pbolReparatur, prefstrErrMsg)
            End If
        Catch ex As Exception
            ' The message starts with the current method's name, for example 'Fehler in Modul
            ' ProjektSynchroAktivieren', followed by the exception text.
            prefstrErrMsg = "Fehler in Modul " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbNewLine & Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub ProjektSynchroAktivierenUndSynchronisieren(pstrPrjNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim synchroService As ISynchroService = SynchroServiceFactory.Create()
            Dim bolIstAktiv As Boolean = synchroService.GetIstProjektSynchroAktiv(AppSettings.FirmenNr, pstrPrjNr, pbolReparatur, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

            ' Synchronisation happens only together with a fresh activation, so for an already
            ' active project this method does nothing. Each step stops at the first reported
            ' error.
            If Not bolIstAktiv Then
                synchroService.ProjektSynchroAktivieren(AppSettings.FirmenNr, pstrPrjNr, pbolReparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                synchroService.ProjektSynchronisieren(AppSettings.FirmenNr, pstrPrjNr, pbolReparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
            End If
        Catch ex As Exception
            prefstrErrMsg = "Fehler in Modul " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbNewLine & Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub TagesplanungUploaden(ByRef prefstrErrMsg As String, pdatMinDatum As Date?, pdatMaxDatum As Date?)
        prefstrErrMsg = ""
        Try
            Dim synchroService As ISynchroService = SynchroServiceFactory.Create()
            ' Minimum and maximum dates are passed to the service unchanged, including when they
            ' are Nothing.
            synchroService.TagesplanungUploaden(AppSettings.FirmenNr, pdatMinDatum, pdatMaxDatum, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = "Fehler in Modul " & System.Reflection.MethodBase.GetCurrentMethod().Name & vbNewLine & Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

End Class
