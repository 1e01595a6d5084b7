/*
 * Carries category data as settable auto-properties with no logic; its identifiers and GUID are
 * plain strings whose format nothing here checks.
 */
namespace Dokumentenmanagement.API
{
  public class Kategorie : IKategorie
  {
    public string AdressgruppenCodexIDs { get; set; }
    public string Bezeichnung { get; set; }
    public string ElternKategorieID { get; set; }
    public bool IstIntern { get; set; }
    public bool IstVorlage { get; set; }
    public string KategorieGUID { get; set; }
    public string KategorieID { get; set; }
    public bool NurTextErlaubt { get; set; }
  }
}
