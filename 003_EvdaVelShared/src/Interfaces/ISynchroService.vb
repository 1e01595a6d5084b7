' Declares synchronisation and upload operations addressed by company number and project or repair
' number. Every member takes a ByRef string prefstrErrMsg that it can write back to the caller.
' Project members come as a set of status query, date query, activate, deactivate and synchronise.
' One set is keyed with pbolReparatur, and a second set for positions has no such flag.
Namespace Interfaces

    Public Interface ISynchroService
        Sub ArtikelLeistungenUploaden(pintFirmenNr As Integer, pstrGruppe As String, ByRef prefstrErrMsg As String)
        Function GetIstProjektSynchroAktiv(pintFirmenNr As Integer, pstrPrjRepNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Boolean
        ''' <summary>
        ''' Unlike its neighbours, it takes no company number but a project number, an HNr string
        ''' and a Boolean flag.
        ''' </summary>
        Function GetIstProjektSynchronisierbar(pstrPrjNr As String, pstrHNr As String, pbolWartungsProjekt As Boolean, ByRef prefstrErrMsg As String) As Boolean
        ''' <summary>
        ''' Returns a nullable Date, so callers must handle a result with no value.
        ''' </summary>
        Function GetProjektSynchroDatum(pintFirmenNr As Integer, pstrPrjRepNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Date?
        Sub ProjektSynchroAktivieren(pintFirmenNr As Integer, pstrPrjRepNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
        Sub ProjektSynchroDeaktivieren(pintFirmenNr As Integer, pstrPrjRepNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
        Sub ProjektSynchronisieren(pintFirmenNr As Integer, pstrPrjRepNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
        Function GetIstProjektPositionenSynchroAktiv(pintFirmenNr As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String) As Boolean
        Function GetProjektPositionenSynchroDatum(pintFirmenNr As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String) As Date?
        Sub ProjektPositionenSynchroAktivieren(pintFirmenNr As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String)
        Sub ProjektPositionenSynchroDeaktivieren(pintFirmenNr As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String)
        Sub ProjektPositionenSynchronisieren(pintFirmenNr As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String)
        Sub SichtenUploaden(pintFirmenNr As Integer, ByRef prefstrErrMsg As String)
        ''' <summary>
        ''' Both date bounds are nullable, so either may be passed as Nothing.
        ''' </summary>
        Sub TagesplanungUploaden(pintFirmenNr As Integer, pdatMinDatum As Date?, pdatMaxDatum As Date?, ByRef prefstrErrMsg As String)
    End Interface

End Namespace
