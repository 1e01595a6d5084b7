/*
 * Plain data holders without logic. Nachka pairs a project number with an amount, CmdLineArgs
 * holds server, login, firm, user and mode settings, and RechnungsprüfungsInfos carries invoice
 * check data.
 */
using System;
using System.Collections.Generic;

namespace ProfiBuchen {

  public class Nachka {

    public string PrjNr { get; set; }

    public double Betrag { get; set; }

    public Nachka() {
    }
  }

  internal class CmdLineArgs {

    public string SQLServer { get; set; }
    public string SQLUser { get; set; }
    public string SQLPassword { get; set; }
    public int FirmenNr { get; set; }
    public int VelvelorUserID { get; set; }
    public string VelvelorServerPfad { get; set; }
    public bool RechCheck { get; set; }
    public bool RechUebersicht { get; set; }
    public bool ERechPaket { get; set; }
  }

  /// <summary>
  /// Every value field is nullable or a reference, so each one can stay unset when the object is
  /// filled only in part.
  /// </summary>
  internal class RechnungsprüfungsInfos {
    public string Status { get; set; }
    public string Notiz { get; set; }
    public int? SachbearbeiterNr { get; set; }
    public string Buchungsart { get; set; }
    public string LieferantNr { get; set; }
    public string RechnungsNr { get; set; }
    public double? Betrag { get; set; }
    public double? Mwst { get; set; }
    public DateTime? Datum { get; set; }
    public bool? NachkaMaterial { get; set; }
    public bool? NachkaVerbucht { get; set; }
    /// <summary>
    /// Nothing here creates this list, so it stays null until it is assigned.
    /// </summary>
    public List<Nachka> NachkaProjekte { get; set; }
  }
}
