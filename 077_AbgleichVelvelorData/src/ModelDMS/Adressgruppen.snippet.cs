namespace AbgleichVelvelor.Data.ModelDMS
{
    public partial class Adressgruppen
    {
        /// <summary>
        /// This class is not registered in DBContextVelvelor, so none of its text lengths are
        /// enforced by the truncation there.
        /// </summary>
        public long ID { get; set; }
        public string AdressgruppeGUID { get; set; }
        public string Bezeichnung { get; set; }
        public string BezeichnungPlural { get; set; }
        public string CodexID { get; set; }
        public bool AuftraegeAnzeigen { get; set; }
        public bool VorlagenAnzeigen { get; set; }
    }
}
