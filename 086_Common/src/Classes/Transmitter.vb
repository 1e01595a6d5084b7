Imports Common.VB.Classes
Imports LIC_Transmit_Interfaces

Namespace Classes
''' <summary>
''' Lädt die Transmit-Schnittstelle (LIC_Transmit.dll), wie Lizenzierung.LizenzierungLaden die Lizenz-Prüfung lädt
''' </summary>
Public Class Transmitter

  ''' <summary>
  ''' Lädt LIC_Transmit.dll aus pstrLicTransmitDir und initialisiert den Transmitter; bei Fehler Nothing und die
  ''' Fehlermeldung in prefstrErrMsg
  ''' </summary>
  Public Shared Function TransmitterLaden(pstrLicTransmitDir As String,
                                          pstrJETDBDir As String,
                                          pstrSQLServer As String,
                                          pstrSQLUser As String,
                                          pstrSQLPassword As String,
                                          pintFirmenNr As Integer,
                                          pbolDebug As Boolean,
                                          ByRef prefstrErrMsg As String) As ITransmitter
    ' Both outputs are reset first, so every early exit returns Nothing and an earlier message
    ' never survives a success.
    TransmitterLaden = Nothing
    prefstrErrMsg = ""

    Try
      Dim strLicTransmitDll As String = System.IO.Path.Combine(pstrLicTransmitDir, "LIC_Transmit.dll")
      If Not System.IO.File.Exists(strLicTransmitDll) Then Throw New System.IO.FileNotFoundException("Transmit-Modul nicht gefunden.", strLicTransmitDll)

      ' If the type is missing, CreateInstance throws, and a class without ITransmitter fails in
      ' CType; both end in the Catch.
      Dim objTransmit As ITransmitter = CType(Activator.CreateInstance(Reflection.Assembly.UnsafeLoadFrom(strLicTransmitDll).GetType("LIC_Transmit.Transmit")), ITransmitter)
      objTransmit.Init(pstrLicTransmitDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword, pintFirmenNr, pbolDebug)

      ' Init reports failure through LastError rather than by throwing, so LastError is checked
      ' before the object is handed out.
      If Not String.IsNullOrEmpty(objTransmit.LastError) Then
        prefstrErrMsg = "Fehler beim Initialisieren des Transmit-Moduls:" & vbNewLine & objTransmit.LastError
        Exit Function
      End If

      TransmitterLaden = objTransmit

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
  End Function

End Class
End Namespace
