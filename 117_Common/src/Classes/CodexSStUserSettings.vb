' Copies the DMS global user settings onto the static Utils.CodexSSt switches at call time, so
' later changes to the settings object are not seen until this runs again. The DB flags become
' InDB or ImOrdner storage modes, and each Anzeigen or Erlauben flag is inverted into the matching
' Hide flag.
Imports Common.VB.Data.Entities
Imports Dokumentenmanagement

Namespace Classes
  
  Public Class CodexSStUserSettings
    
    #Region "'Public Functions'"

    Public Shared Sub ApplyUserSettings(pUserSettings As XWinArchivDMSGlobalEinstellungen)
      Utils.CodexSSt.Dokumentspeicherung = If(pUserSettings.DokuInDBSpeichern, Utils.Dokumentspeicherung.InDB, Utils.Dokumentspeicherung.ImOrdner)
      Utils.CodexSSt.Bildspeicherung = If(pUserSettings.BilderInDBSpeichern, Utils.Dokumentspeicherung.InDB, Utils.Dokumentspeicherung.ImOrdner)
      ' Inverted: GeraeteAnzeigen = True gives HideGeraete = False.
      Utils.CodexSSt.HideGeraete = Not pUserSettings.GeraeteAnzeigen
      Utils.CodexSSt.HideVorlagen = Not pUserSettings.VorlagenAnzeigen
      Utils.CodexSSt.HideKategorieBearbeitung = Not pUserSettings.KategorieBearbeitungAnzeigen
      Utils.CodexSSt.HideDokumenteLoeschen = Not pUserSettings.DokumenteLoeschenErlauben
      Utils.CodexSSt.DokumentHinzufuegeAktion = pUserSettings.DokumentHinzufuegeAktionEnum
      Utils.CodexSSt.HideOrdnerBearbeitung = Not pUserSettings.OrdnerBearbeitungErlauben
      Utils.CodexSSt.OCRTextErkennung = pUserSettings.OCRTextErkennung
      Utils.CodexSSt.CodexPdfAnzeige = pUserSettings.CodexPdfAnzeige
      Utils.CodexSSt.CodexBildAnzeige = pUserSettings.CodexBildAnzeige
      Utils.CodexSSt.MerklistenSchliessAktion = pUserSettings.MerklistenSchliessAktionEnum            
    End Sub
		
    #End Region

  End Class
End Namespace
