/*
 * Turns the state of MainVM into supplier postings through OPVerbuchenLib and reports the outcome
 * in message boxes. main chooses one of three paths: archive the invoice only, post it once per
 * split row, or, in invoice-check mode, update the status of an invoice that is already posted.
 * After posting or checking, it can also write post-calculation entries per project row, either as
 * material values or as external services. prepareBuchung builds the posting record from the form
 * and the supplier record. The two prepareNachka methods take the posting number and archive GUID
 * from that record. getNachkabeträgeFuerBuchung works the other way, loading the stored entries of
 * a posting back into MainVM.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;


namespace ProfiBuchen
{
    internal class VerbuchenClass
    {
        private OPVerbuchenTempLib OPVerbuchenLib { get; }

        public VerbuchenClass(OPVerbuchenTempLib opVerbuchenLib)
        {
            this.OPVerbuchenLib = opVerbuchenLib;
        }


        /// <summary>
        /// Any exception, including an unknown Buchungsart from prepareBuchung, is caught at the
        /// end and shown as a message; postings already made by earlier Execute calls are not
        /// reversed here.
        /// </summary>
        public void main(MainVM mainVM)
        {
            try
            {

                // Built once before branching; in invoice-check mode this record, with the stored
                // posting number and archive GUID, is the one used for the status update and the
                // post-calculation.
                var preparedBuchung = prepareBuchung(mainVM);
                // Full path of the invoice file that is passed to the archive and posting calls
                // and deleted after success.
                var imagename = mainVM.FolderPath + Path.DirectorySeparatorChar + mainVM.InvoiceFileName;


                // Overview mode only archives the file under the DMS label and keyword for the
                // supplier. A non-empty return counts as success, and only then is the file
                // deleted. The LastInfo and LastError messages below are not shown in this mode.
                if (mainVM.Rechnungsübersicht)
                {
                    string DMS = OPVerbuchenLib.Verbuchen.ExecuteArchivHinzufuegen(mainVM.DMSBezeichnung, mainVM.DMSSchlagwort, "", imagename, mainVM.LieferantNr);
                    if (!String.IsNullOrEmpty(DMS))
                    {
                        MessageBox.Show("Rechnung erfolgreich in ArchivDMS hinzugefügt.", "Rechnung speichern", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        File.Delete(imagename);
                    }
                    else
                    {
                        MessageBox.Show("Die Rechnung konnte nicht in ArchivDMS hinzugefügt werden.", "Rechnung speichern", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
                else

                {
                    if (!mainVM.Rechnungsprüfung)
                    {
                        string MainProject = "";
                        // The project of the first post-calculation row, or "" if there is none,
                        // is passed along with every split posting.
                        if (mainVM.Nachkabeträge.Beträge.Count > 0) MainProject = mainVM.Nachkabeträge.Beträge[0].ProjektNr;


                        bool splitBeträge = mainVM.SplitBeträge.Beträge.Count > 1 ? true : false;

                        foreach (SplitBetrag betrag in mainVM.SplitBeträge.Beträge)
                        {
                            // Each row gets a fresh record from prepareBuchung, so values set for
                            // one row do not carry over; with a single row, the form's amount,
                            // accounts, remark and VAT rate are posted unchanged.
                            preparedBuchung = prepareBuchung(mainVM);
                            if (mainVM.SplitBeträge.Beträge.Count > 1)
                            {
                                // The row's gross amount keeps the sign of the whole posting: for
                                // an invoice of 300, prepareBuchung gives -300, and a row of 100
                                // is posted as -100; for a Gutschrift the sign stays positive.
                                preparedBuchung.Betrag = betrag.Bruttobetrag * Math.Sign(preparedBuchung.Betrag);
                                preparedBuchung.DatevSkontoKonto2 = betrag.SkontoKontoNr;
                                preparedBuchung.Datevkonto2 = betrag.KontoNr;
                                preparedBuchung.Bemerkung = betrag.Bezeichnung;
                                preparedBuchung.MWST = betrag.Mwst;
                            }
                            // Execute returns the posted record. After the loop, preparedBuchung
                            // holds the last row's result, whose number and archive GUID the
                            // post-calculation below uses. With no rows, the record from the start
                            // is kept.
                            preparedBuchung = OPVerbuchenLib.Verbuchen.Execute(preparedBuchung, mainVM.DMSBezeichnung, mainVM.DMSSchlagwort, MainProject, imagename, splitBeträge);
                        }
                    }
                    else
                    {
                        // In invoice-check mode nothing new is posted; the status is updated only
                        // when a booked invoice is shown.
                        if (mainVM.ShowGebuchteRechnungen)
                        {
                            OPVerbuchenLib.Verbuchen.UpdateStatusSachbearbeiter(preparedBuchung);
                        }
                    }

                    if (mainVM.VerbuchenNachka)
                    {
                        // Skipped only when all three hold: invoice-check mode is on, a booked
                        // invoice is shown, and its post-calculation is already posted.
                        if (!mainVM.Rechnungsprüfung || !mainVM.ShowGebuchteRechnungen || !mainVM.NachkaVerbucht)
                        {
                            // The whole list goes either to material values or to external
                            // services, never split between the two.
                            if (mainVM.VerbuchenNachkaMaterial)
                            {
                                var preparedNachkaMaterialwerte = prepareNachkaMaterialwerte(preparedBuchung, mainVM);
                                OPVerbuchenLib.Verbuchen.ExecuteNachkalkMaterialwerte(preparedNachkaMaterialwerte, preparedBuchung.ArchivDMSGUID, mainVM.NachkaVerbucht);

                            }
                            else
                            {
                                var preparedNachkaFremdleistung = prepareNachkaFremdleistung(preparedBuchung, mainVM);
                                OPVerbuchenLib.Verbuchen.ExecuteNachkalkFremdleistung(preparedNachkaFremdleistung, preparedBuchung.ArchivDMSGUID, mainVM.NachkaVerbucht);
                            }
                        }
                    }

                    // LastInfo is shown and then cleared; a non-empty LastError means failure, so
                    // the file is kept and no success message appears.
                    if (OPVerbuchenLib.Verbuchen.LastInfo.Length > 0)
                    {
                        MessageBox.Show(OPVerbuchenLib.Verbuchen.LastInfo, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        OPVerbuchenLib.Verbuchen.LastInfo = "";
                    }

                    if (OPVerbuchenLib.Verbuchen.LastError.Length > 0)
                    {
                        MessageBox.Show(OPVerbuchenLib.Verbuchen.LastError, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    else
                    {
                        // Keep Image if setting ist set
                        if (!mainVM.Rechnungsprüfung)
                        {
                            // Outside invoice-check mode the invoice file is deleted unless this
                            // setting reads "Wahr" in any case; any other value leads to deletion.
                            // In invoice-check mode the file is always kept.
                            mainVM.OpSettings.TryReadSetting("LieferantenRechnung_ImAusgangsordnerNichtLöschen", out string defaultZahlungsart);
                            if (!String.Equals(defaultZahlungsart, "Wahr", StringComparison.OrdinalIgnoreCase))  
                            { 
                                File.Delete(imagename);
                            }
                        }
                        MessageBox.Show("Buchung erfolgreich verbucht.", "Erfolgreich", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Creates one external-service entry per post-calculation row that has a project number;
        /// rows with an empty number are skipped. The supplier name becomes the subcontractor, and
        /// the project search term becomes the notes. The amount is positive for an invoice, the
        /// opposite of the posting itself, and negated otherwise. Since prepareBuchung accepts only
        /// Rechnung and Gutschrift, "otherwise" means a credit note, where 50 becomes -50.
        /// </summary>
        private List<Entities.Fremdleistung> prepareNachkaFremdleistung(Entities.BuchungenLieferanten pPreparedBuchung, MainVM pMainVM)
        {
            List<Entities.Fremdleistung> preparedProjectList = new List<Entities.Fremdleistung>();
            foreach (var betrag in pMainVM.Nachkabeträge.Beträge)
            {
                if (betrag.ProjektNr.Length > 0)
                {
                    Entities.Fremdleistung preparedFremdleistung = new Entities.Fremdleistung();

                    double PrjBetrag = betrag.Betrag;
                    string PrjSuchbegriff = betrag.ProjektSuchbegriff;
                    string PrjNr = betrag.ProjektNr;

                    preparedFremdleistung.PrjNr = PrjNr;
                    preparedFremdleistung.Datum = pPreparedBuchung.Datum;
                    preparedFremdleistung.Subunternehmer = pPreparedBuchung.LieferantName;
                    preparedFremdleistung.Notizen = PrjSuchbegriff;
                    preparedFremdleistung.RechnungNr = pPreparedBuchung.RechnungsNr;
                    if (pPreparedBuchung.Buchungsart.Equals("Rechnung"))
                    {
                        preparedFremdleistung.RechnungBetrag = PrjBetrag;
                    }
                    else // Gutschrift
                    {
                        preparedFremdleistung.RechnungBetrag = PrjBetrag * -1;
                    }

                    preparedFremdleistung.Reparatur = false;
                    preparedFremdleistung.OPLieferantenBuchungsNr = pPreparedBuchung.BuchungsNr;
                    preparedFremdleistung.ArchivDMSGUID = pPreparedBuchung.ArchivDMSGUID;

                    preparedProjectList.Add(preparedFremdleistung);
                }
            }

            return preparedProjectList;
        }

        /// <summary>
        /// Uses the same row filter and sign rule as prepareNachkaFremdleistung, but each entry is
        /// a manual material line with quantity 1, no discount, and EK equal to VK.
        /// </summary>
        private List<Entities.Materialwerte> prepareNachkaMaterialwerte(Entities.BuchungenLieferanten pPreparedBuchung, MainVM pMainVM)
        {
            List<Entities.Materialwerte> preparedProjectList = new List<Entities.Materialwerte>();
            foreach (var betrag in pMainVM.Nachkabeträge.Beträge)
            {
                if (betrag.ProjektNr.Length > 0)
                {
                    Entities.Materialwerte preparedMaterialwert = new Entities.Materialwerte();

                    double PrjBetrag = betrag.Betrag;
                    string PrjNr = betrag.ProjektNr;

                    preparedMaterialwert.PrjNr = PrjNr;
                    preparedMaterialwert.Datum = pPreparedBuchung.Datum;
                    // The current time, formatted with the current culture's defaults.
                    preparedMaterialwert.ImportDatum = DateTime.Now.ToString();
                    preparedMaterialwert.Nr = "man. Position";
                    preparedMaterialwert.PosArt = "M";
                    preparedMaterialwert.Rabatt = 0;
                    // The setting is read again for every row. Unless it is "Wahr" in any case,
                    // the long text is "RNr: " + invoice number + " " + remark for both kinds, for
                    // example "RNr: R17 Kabel". With "Wahr" it is the supplier name, then " RNr: "
                    // for an invoice or " Gutschriftsnr: " for a credit note, then the number.
                    pMainVM.OpSettings.TryReadSetting("LieferantenRechnung_BemerkungAlsNachkaText", out string bemerkungAlsNachkaText);
                    bool bemerkungAlsNeueZeileteil1 = !string.Equals(bemerkungAlsNachkaText, "Wahr", StringComparison.OrdinalIgnoreCase); 

                    if (pPreparedBuchung.Buchungsart.Equals("Rechnung"))
                    {
                        if (bemerkungAlsNeueZeileteil1)
                        {
                            preparedMaterialwert.Langtext = "RNr: " + pPreparedBuchung.RechnungsNr + " " + pPreparedBuchung.Bemerkung;
                        }
                        else
                        {
                            preparedMaterialwert.Langtext = pPreparedBuchung.LieferantName + " RNr: " + pPreparedBuchung.RechnungsNr;
                        }

                        preparedMaterialwert.EK = PrjBetrag;
                        preparedMaterialwert.VK = PrjBetrag;
                    }
                    else // Gutschrift
                    {
                        if (bemerkungAlsNeueZeileteil1)
                        {
                            preparedMaterialwert.Langtext = "RNr: " + pPreparedBuchung.RechnungsNr + " " + pPreparedBuchung.Bemerkung;
                        }
                        else
                        {
                            preparedMaterialwert.Langtext = pPreparedBuchung.LieferantName + " Gutschriftsnr: " + pPreparedBuchung.RechnungsNr;
                        }

                        preparedMaterialwert.EK = PrjBetrag * -1;
                        preparedMaterialwert.VK = PrjBetrag * -1;
                    }

                    preparedMaterialwert.Menge = 1;
                    preparedMaterialwert.ImpoFIBU = false;
                    preparedMaterialwert.Reparatur = false;
                    preparedMaterialwert.OPLieferantenBuchungsNr = pPreparedBuchung.BuchungsNr;
                    preparedMaterialwert.ArchivDMSGUID = pPreparedBuchung.ArchivDMSGUID;

                    preparedProjectList.Add(preparedMaterialwert);
                }
            }

            return preparedProjectList;
        }

        /// <summary>
        /// Builds the posting record from the form. A new posting number is drawn only outside
        /// invoice-check mode. In that mode with a booked invoice shown, the number and the archive
        /// GUID come from that invoice; otherwise they stay at their defaults.
        /// </summary>
        private Entities.BuchungenLieferanten prepareBuchung(MainVM mainVM)
        {
            Entities.BuchungenLieferanten preparedBuchung = new Entities.BuchungenLieferanten();
            // This value is overwritten below by ArtDerBuchung before the record is returned.
            preparedBuchung.Buchungsart = "0"; // Andere Buchung

            if(!mainVM.Rechnungsprüfung)
            {
                preparedBuchung.BuchungsNr = OPVerbuchenLib.Helfer.getNextBuchungsNr();
            }
            else if (mainVM.ShowGebuchteRechnungen)
            {
                preparedBuchung.BuchungsNr = mainVM.GebuchteRechnung.OPBuchungsNr;
                preparedBuchung.ArchivDMSGUID = mainVM.GebuchteRechnung.ArchivDMSGUID;
            }
            

            // Name and address are copied from the supplier record looked up by number; the form
            // supplies only the number.
            var lieferant = OPVerbuchenLib.Helfer.getLieferantByLieferantNr(mainVM.LieferantNr);
            preparedBuchung.LieferantNr = mainVM.LieferantNr;
            preparedBuchung.LieferantName = lieferant.LieferantName;
            preparedBuchung.LieferantStraße = lieferant.LieferantStraße;
            preparedBuchung.LieferantPLZ = lieferant.LieferantPLZ;
            preparedBuchung.LieferantOrt = lieferant.LieferantOrt;
            preparedBuchung.LieferantNKZ = lieferant.LieferantNKZ;
            preparedBuchung.RechnungsNr = mainVM.RechnungsNr;
            preparedBuchung.AngelegtWann = DateTime.Now;
            preparedBuchung.BearbeitetWann = DateTime.Now;

            preparedBuchung.Buchungsart = mainVM.ArtDerBuchung;
            // An invoice is stored as a negative amount with its due date, and a credit note as a
            // positive amount without one; any other value throws, so main posts nothing for it.
            switch (preparedBuchung.Buchungsart)
            {
                case "Rechnung":
                    preparedBuchung.Betrag = mainVM.Betrag * -1;
                    preparedBuchung.Fälligkeit = mainVM.Fälligkeit;
                    break;
                case "Gutschrift":
                    preparedBuchung.Betrag = mainVM.Betrag;
                    break;
                default:
                    throw new Exception("Buchungsart wurde nicht gewählt oder konnte nicht erkannt werden");
            }

            preparedBuchung.Datum = mainVM.Belegdatum;
            preparedBuchung.DatevSkontoKonto2 = mainVM.SkontoKonto;
            preparedBuchung.Datevkonto2 = mainVM.Konto;
            preparedBuchung.SkontoZeit = mainVM.SkontoTage;
            // Cash discount as a percentage of the form amount: 4 on 200 gives 2, and an amount of
            // 0 gives 0 instead of dividing by zero. Because the unsigned form amount is used, the
            // percentage is positive for invoices as well.
            preparedBuchung.Skonto = mainVM.Betrag == 0 ? 0 : mainVM.SkontoBetrag * 100 / mainVM.Betrag;
            preparedBuchung.Bemerkung = mainVM.Bemerkung;
            preparedBuchung.StatusRechnung = mainVM.Status;
            preparedBuchung.BenutzerNummer = mainVM.SachbearbeiterNummer;
            preparedBuchung.AngelegtWer = mainVM.VelvelorUserID;
            preparedBuchung.BearbeitetWer = mainVM.VelvelorUserID;
            preparedBuchung.Dokument = "";
            preparedBuchung.MWST = mainVM.Mwst;
            preparedBuchung.ZahlungsArt = mainVM.Zahlungsart;

            return preparedBuchung;
        }


        /// <summary>
        /// Returns the open postings for the given user, passed straight through from the posting
        /// library.
        /// </summary>
        public List<Entities.BuchungenLieferanten> getOffeneBuchungen(int UserID)
        {
            return OPVerbuchenLib.Verbuchen.GetOffeneRechnungen(UserID);
        }

        
        /// <summary>
        /// Appends the stored material values of posting OPNr, then its external services, to
        /// MainVM's post-calculation rows; rows already there are not cleared here. Material rows
        /// take EK as their amount, service rows take RechnungBetrag, and each project's search
        /// term is looked up from the database.
        /// </summary>
        public void getNachkabeträgeFuerBuchung(MainVM mainVM, int OPNr)
        {
            var materialwerte = OPVerbuchenLib.Verbuchen.GetNachkalkMaterialwerte(OPNr);
            foreach (Entities.Materialwerte materialwert in materialwerte)
            {
                Projektbetrag neuerBetrag = mainVM.Nachkabeträge.AddBetrag();
                neuerBetrag.Betrag = materialwert.EK;
                neuerBetrag.ProjektNr = materialwert.PrjNr;
                neuerBetrag.ProjektSuchbegriff = mainVM.DbFunction.GetProjektSuchbegriff(materialwert.PrjNr);
            }

            var fremdleistungen = OPVerbuchenLib.Verbuchen.GetNachkalkFremdleistungen(OPNr);
            foreach (Entities.Fremdleistung fremdleistung in fremdleistungen)
            {
                Projektbetrag neuerBetrag = mainVM.Nachkabeträge.AddBetrag();
                neuerBetrag.Betrag = fremdleistung.RechnungBetrag;
                neuerBetrag.ProjektNr = fremdleistung.PrjNr;
                neuerBetrag.ProjektSuchbegriff = mainVM.DbFunction.GetProjektSuchbegriff(fremdleistung.PrjNr);
            }



            // This method only ever sets NachkaVerbucht to true, never back to false; once it is
            // set, main skips the post-calculation when this booked invoice is checked again.
            if (mainVM.Nachkabeträge.NachkaVorhanden)
            {
                mainVM.NachkaVerbucht = true;
            }
        }

    }

}
